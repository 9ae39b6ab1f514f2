/*
 * Moves the installation directory from the registry's current install path to a pending new one.
 * Start copies every file under the old path to the same relative place under the new path,
 * reporting progress through EventBusService events. Only when every copy succeeds does it update
 * the registry and in-memory paths, restart the background task and delete the old directory.
 */
using ZenlaVia.Core.Commons;
using static ZenlaVia.Core.Commons.ConstantDefine;
using ZenlaVia.Core.Model.Dwg;
using ZenlaVia.Core.Task;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;
using System.IO;

namespace ZenlaVia.Core.Service
{
	/// <summary>
	/// 移动模型目录
	/// </summary>
	public class MoveModelService : BaseService
	{
		private static MoveModelService instance;

		public static MoveModelService Instance
		{
			get
			{
				if (instance == null)
					instance = new MoveModelService();
				return instance;
			}
			set
			{
				instance = value;
			}
		}

		/// <summary>
		/// 是否在移动模型中
		/// </summary>
		public bool Running { get; set; }

		/// <summary>
		/// 开始
		/// </summary>
		public void Start()
		{
			// Runs only when no move is in progress and a pending new install path exists.
			if (!Running && InstallService.Instance.HasInstallPathNew())
			{
				Running = true;
				string oldInstallPath = InstallService.Instance.RegistryReadInstallPath();
				string newInstallPath = InstallService.Instance.RegistryReadInstallPathNew();
				//抓取所有的子文件夹
				List<FileInfo> allfiles = new List<FileInfo>();
				FileAccessHelper.FindAllSubFile(oldInstallPath, allfiles);
				int allFileCount = allfiles.Count;
				int count = 0;
				int copyPercent = 90;
				int deletePercent = 10;
				// An empty old directory ends the move without raising any events and leaves the
				// registry unchanged.
				if (allFileCount == 0)
				{
					Running = false;
					return;
				}

				ModelData data = new ModelData();
				data.Percent = 0;
				EventBusService.Instance.OnClickMouseInvoke(
						"move_model_start",
						data);
				foreach (var file in allfiles)
				{
					var itemFile = file.FullName;
					// Replace swaps every occurrence of the old path text within the full name,
					// placing each file at its relative location under the new root.
					var filePathNew = itemFile.Replace(oldInstallPath, newInstallPath);

					FileAccessHelper.CreateFileDirectory(filePathNew);
					//创建nginx目录
					var tempdir = newInstallPath + "\\Nginx\\temp";
					DirectoryInfo dinfo = new DirectoryInfo(tempdir);
					if (!dinfo.Exists)
					{
						dinfo.Create();
					}
					var ok = FileAccessHelper.CopyFileFilterByMd5(itemFile, filePathNew);
					if (ok)
					{
						count++;
						// Copying fills 0 to 90 by file count: 50 of 200 files gives 50*90/200 =
						// 22. Multiplying first keeps small ratios from truncating to 0. Failed
						// copies are not counted and raise no event.
						data.Percent = count * copyPercent / allFileCount;

						EventBusService.Instance.OnClickMouseInvoke(
							"move_model_doing",
							data);
					}
				}

				// Any failed copy leaves count short, so the registry keeps the old path and the
				// old directory is not deleted.
				if (count == allFileCount)
				{
					//设置新的路径
					InstallService.Instance.RegistrySaveInstallPath(newInstallPath);
					InstallService.Instance.RegistrySaveInstallPathOld(newInstallPath);
					InstallService.Instance.RegistrySaveInstallPathNew("");

					WpfApplicationHelper.ApplicationPath = newInstallPath;
					AppData.LocalModelFullPath = AppData.LocalModelFullPath.Replace(oldInstallPath, newInstallPath);

					// The task is restarted only after the registry and in-memory paths point at
					// the new location.
					BackgroundTask.Instance.StopTask();
					BackgroundTask.Instance.StartTask();

					// Reports 90 + 10/5 = 92 before the old directory is deleted.
					data.Percent = copyPercent + deletePercent / 5;
					EventBusService.Instance.OnClickMouseInvoke(
						"move_model_deleting",
						data);
					//删除旧目录
					FileAccessHelper.DeleteDirectory(oldInstallPath);
					data.Percent = 100;
					EventBusService.Instance.OnClickMouseInvoke(
						"move_model_finish",
						data);
				}
				else
				{
					EventBusService.Instance.OnClickMouseInvoke(
						"move_model_fail",
						data);
				}
			}
		}

		/// <summary>
		/// 停止
		/// </summary>
		/// <param name="doCallback">是否回调</param>
		public void Stop(bool doCallback = true)
		{
			Running = false;
		}

		/// <summary>
		/// 重启
		/// </summary>
		public void Restart()
		{
			Stop(false);
			Start();
		}
	}
}
