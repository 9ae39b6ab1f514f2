/*
 * Builds a new model from selected components of an existing SVF model and hands it to the upload
 * service. Extract loads the source document and copies each requested node, with its chain of
 * ancestors, into a fresh document through ImportNodeWithPath. It saves that document to a
 * per-user, year-month folder, runs an external tool to produce model.sdb, zips the folder,
 * creates an upload task and opens the resulting model page in a browser. Progress goes out
 * through the singleton's OnClickMouseInvoke as extract_model_start, extract_model_doing,
 * extract_model_success or extract_model_fail. A license check gates the whole run.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;
using ZenlaVia.Core.Commons;
using static ZenlaVia.Core.Commons.ConstantDefine;
using ZenlaVia.Core.Libs.Bim;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Dwg;
using ZenlaVia.Core.Model.Paths;
using ZenlaVia.Core.Model.Upload;
using ZenlaVia.Core.Service.Trans;
using ZenlaVia.Core.Utils;
using Newtonsoft.Json.Linq;
using Obmevan.ForgeAuthor.Svf;
using Obmevan.ForgeAuthor.Svf.Types;

namespace ZenlaVia.Core.Service
{
	/// <summary>
	/// 提取模型
	/// </summary>
	public class ExtractModelService : BaseService
	{
		/// <summary>
		/// Lazily created by Instance; Extract raises all of its progress events through this same
		/// instance.
		/// </summary>
		private static ExtractModelService instance = null;
		public static ExtractModelService Instance
		{
			get
			{
				if (instance == null)
					instance = new ExtractModelService();
				return ExtractModelService.instance;
			}
		}

		/// <summary>
		/// Start sets this only while a user is logged in (AppData.MyInfo present); Stop clears it.
		/// </summary>
		public bool Running { get; set; }

		public void Start()
		{
			if (AppData.MyInfo != null)
			{
				if (!Running && AppData.MyInfo != null)
				{
					Running = true;
				}
			}
		}

		public void Stop(bool doCallback = true)
		{
			Running = false;
		}

		/// <summary>
		/// Clears Running, then sets it again only if a user is logged in.
		/// </summary>
		public void Restart()
		{
			Stop(false);
			Start();
		}

		/// <summary>
		/// 提取一部分构件为新模型
		/// </summary>
		/// <param name="sourcePath">原始路径</param>
		/// <param name="modeName">模型名称</param>
		/// <param name="dbId">构件ID</param>
		/// <param name="projectid">模型的项目ID</param>
		/// <param name="treeid">模型的项目文件夹分支ID</param>
		/// <param name="lvmid">模型ID</param>
		/// <returns></returns>
		public ResultEntity Extract(string sourcePath, string modeName, int dbId, string projectid, string treeid, string lvmid = "")
		{
			// Wraps the single id in a list so both overloads share the same validation and
			// extraction path.
			List<int> dbIds = new List<int>() { dbId };
			return Extract(sourcePath, modeName, dbIds, projectid, treeid, lvmid);
		}


		/// <summary>
		/// 提取一部分构件为新模型
		/// </summary>
		/// <param name="sourcePath">原始路径</param>
		/// <param name="modelName">模型名称</param>
		/// <param name="dbIds">构件ID</param>
		/// <param name="projectid">模型的项目ID</param>
		/// <param name="treeid">模型的项目文件夹分支ID</param>
		/// <param name="lvmid">模型ID</param>
		/// <returns></returns>
		public ResultEntity Extract(string sourcePath, string modelName, List<int> dbIds, string projectid, string treeid, string lvmid = "")
		{
			ResultEntity resultEntity = new ResultEntity();
			// Missing inputs get the code set by Let102. projectid is required only when the API
			// kind is not cloud, while treeid and at least one dbId are always required.
			if (string.IsNullOrEmpty(sourcePath)
				|| string.IsNullOrEmpty(modelName)
				|| (!AppData.IsApiKind2Cloud && string.IsNullOrEmpty(projectid))
				|| string.IsNullOrEmpty(treeid)
				|| dbIds == null
				|| dbIds.Count < 1)
			{
				resultEntity.Let102();
				return resultEntity;
			}
			// On a failed check, CheckLicense has already shown a message box, and the result is
			// marked with Let103 below.
			if (CheckLicense())
			{
				// The session spans all loading and saving of SVF documents and is disposed when
				// extraction ends, including on exception.
				using (BimApp.CreateSession())
				{
					// A path ending in "zip" (case-sensitive) is read as a zipped SVF package;
					// anything else is read as a loose SVF file.
					var sourceSvf = sourcePath.EndsWith("zip")
						? SvfDocument.LoadFromZipFile(sourcePath)
						: SvfDocument.LoadFromSvfFile(sourcePath);

					int percent = 0;
					// Half of the progress bar is split evenly over the ids with integer division.
					// Three ids give 16 each, reaching 48; more than 50 ids give 0 per id.
					int subPercent = dbIds.Count <= 0 ? 50 : 50 / dbIds.Count;//50
					// Remaining shares are 30 once model.sdb exists and 10 before zipping; on
					// upload success Percent is then forced to 100. With one id the sequence is
					// 50, 80, 90, then 100.
					int checkAndCreateModelsDbSubPercent = 30;
					int generateThumbnailSubPercent = 10;
					int zipSubPercent = 10;

					// One ModelData object is reused for every event, so its Percent is changed in
					// place between events.
					ModelData data = new ModelData();
					data.Percent = percent;
					try
					{
						PathEntity pathEntity = new PathEntity
						{
							LocalBasePath = AppData.LocalModelFullPath,
							ApiKind = AppData.ApiKind,
							UserId = AppData.MyInfo.id + "",
							SubPathYearMonth = DateUtil.CurrentYearMonth()
						};
						// Path without an extension: the model folder is saved here and the zip is
						// written beside it as this path plus .zip.
						var targetPath = pathEntity.GetFullSvfZipFilePathWithOutExt();

						Instance.OnClickMouseInvoke(
							"extract_model_start",
							data);

						bool checkAndCreateModelsDbOk;

						// 模型提取
						using (var target = new SvfDocument())
						{
							// The new document takes the chosen name and the source metadata, but
							// its default camera is cleared so it is not inherited from the
							// source.
							target.Model.Name = modelName;
							target.Metadata = sourceSvf.Metadata;
							target.Metadata.DefaultCamera = null;

							if (dbIds != null && dbIds.Count > 0)
							{
								foreach (int dbId in dbIds)
								{
									// Ids not found in the source are skipped but still advance
									// the progress.
									var node = sourceSvf.FindNodeById(dbId);
									if (node != null)
										ImportNodeWithPath(target.Model, node, sourceSvf.Model);

									percent += subPercent;
									data.Percent = percent;
									Instance.OnClickMouseInvoke(
										"extract_model_doing",
										data);
								}
							}

							// Saving has to finish first, because model.sdb generation reads
							// 3d.svf from this folder.
							target.SaveToFolder(targetPath);
							target.Dispose();
						}

						// 检查model.sdb文件是否生成成功
						// 未成功则重新生成
						checkAndCreateModelsDbOk = checkGenerateModelsDb(
							targetPath,
							generateThumbnailSubPercent);
						// checkGenerateModelsDb received 10 as its retry count, so the tool ran at
						// most 10 times before this failure is logged.
						if (!checkAndCreateModelsDbOk)
						{
							LogService.LogDay("model.sdb生成失败：" + targetPath);
						}
						else
						{
							percent += checkAndCreateModelsDbSubPercent;
							data.Percent = percent;

							Instance.OnClickMouseInvoke(
								"extract_model_doing",
								data);
						}

						// Zipping, upload and opening the browser happen only when model.sdb was
						// produced; otherwise the result is marked with LetNetError in the else
						// branch.
						if (checkAndCreateModelsDbOk)
						{
							// 压缩待上传的模型
							percent += zipSubPercent;
							data.Percent = percent;
							Instance.OnClickMouseInvoke(
								"extract_model_doing",
								data);

							var zipPath = targetPath + ".zip";
							// Any zip left at this path by an earlier run is removed first, so the
							// archive holds only this extraction.
							FileAccessHelper.DeleteFile(zipPath);
							ZipUtil.ZipDirectory(targetPath, zipPath);

							// 调用上传服务
							var localModelInfoEntity = TransModelService.Instance.FetchLocalModelInfo(
								AppData.LocalModelFullPath,
								targetPath,
								zipPath);
							// Registers an upload task as a new model in component-extraction
							// mode. Its ResultEntity becomes this method's result and carries the
							// created task data on success.
							resultEntity = ModelTransUploadService.Instance.CreateLvmUploadTask(
								string.Empty,
								localModelInfoEntity,
								ModelUploadType.模型新建,
								modelName,
								projectid,
								treeid,
								lvmid,
								AppData.MyInfo.id,
								AppData.MyInfo.lastname,
								string.Empty,
								"11",
								(int)UploadMode.拆模构件提取);

							// 回调模型网址
							if (resultEntity.ReadIsOk())
							{
								percent += zipSubPercent;
								// From the created task data, takes the tree id under the cloud
								// API kind or the model id otherwise, and opens that id in the
								// browser.
								var theLvmidOrTreeid = FeachLvmidOrTreeid(resultEntity.data);
								OpenUrl(theLvmidOrTreeid, projectid);
								data.Percent = 100;
								Instance.OnClickMouseInvoke(
									"extract_model_success",
									data);
							}
							else
							{
								data.Percent = percent;
								Instance.OnClickMouseInvoke(
									"extract_model_fail",
									data);
							}
						}
						else
						{
							resultEntity.LetNetError();
							data.Percent = percent;
							Instance.OnClickMouseInvoke(
								"extract_model_fail",
								data);
						}
					}
					catch (Exception e)
					{
						// Failures during loading, extraction, saving, zipping or upload land
						// here. Only the stack trace is logged, and the returned result is
						// whatever resultEntity held when the exception was thrown.
						LogService.Log(e.StackTrace);
						data.Percent = percent;
						Instance.OnClickMouseInvoke(
							"extract_model_fail",
							data);
					}
				}
			}
			else
			{
				resultEntity.Let103();
			}

			return resultEntity;
		}

		/// <summary>
		/// Recursively recreates sourceNode's ancestor chain under targetNodeRoot and returns the
		/// target node that matches sourceNode. It resolves the parent first: the target root when
		/// the source parent is the source root, otherwise the recursive result. It then reuses a
		/// child with the same Name or imports the node, so ids that share ancestors end up under
		/// one copy of each ancestor. Matching uses Name alone.
		/// </summary>
		private SvfNode ImportNodeWithPath(
			SvfNode targetNodeRoot,
			SvfNode sourceNode,
			SvfNode sourceNodeRoot)
		{
			var parentNode = ReferenceEquals(sourceNode.Parent, sourceNodeRoot)
				? targetNodeRoot
				: ImportNodeWithPath(targetNodeRoot, sourceNode.Parent, sourceNodeRoot);

			var currNode = parentNode.Children.FirstOrDefault(x => x.Name == sourceNode.Name);
			if (currNode == null)
			{
				currNode = parentNode.Children.ImportNode(sourceNode);
			}
			return currNode;
		}

		public bool OpenUrl(string theLvmidOrTreeid, string projectid)
		{
			// Builds a verify-login URL from the logged-in user's login id, password and id, plus
			// the given model or tree id and project. It opens the URL through BrowserHelper and
			// returns whether that call reports success.
			var url = AppData.Get_BdipServerVerifyLoginUrl(
				AppData.MyInfo.loginid,
				AppData.MyInfo.password,
				AppData.MyInfo.id + "",
				theLvmidOrTreeid + string.Empty,
				projectid);
			var success = BrowserHelper.OpenBrowserUrl(url);
			return success;
		}

		/// <summary>
		/// Picks the id to open from upload task data: treeid under the cloud API kind, otherwise
		/// lvmid. A typed deserialization is tried first; if it yields null, the same key is read
		/// from data as a JToken. Returns an empty string when neither applies.
		/// </summary>
		public string FeachLvmidOrTreeid(object data)
		{
			string theLvmidOrTreeid = "";
			UploadTaskEntity uploadTask = JsonHelper.Deserialize<UploadTaskEntity>(data);
			if (uploadTask != null)
			{
				if (AppData.IsApiKind2Cloud)
				{
					theLvmidOrTreeid = uploadTask.treeid + "";
				}
				else
				{
					theLvmidOrTreeid = uploadTask.lvmid + "";
				}
			}
			else
			{
				//找不到实际的类型定义时使用
				var obj = data as JToken;
				if (obj != null)
				{
					if (AppData.IsApiKind2Cloud)
					{
						theLvmidOrTreeid = obj["treeid"].ToString();
					}
					else
					{
						theLvmidOrTreeid = obj["lvmid"].ToString();
					}
				}
			}
			return theLvmidOrTreeid;
		}

		/// <summary>
		/// 检查生成models.db文件
		/// </summary>
		/// <param name="targetPath"></param>
		/// <param name="retry"></param>
		/// <returns></returns>
		private bool checkGenerateModelsDb(
			string targetPath,
			int retry = 10)
		{
			bool ok = false;
			// Runs GenerateModelsDb until it returns 0 or the retry attempts are used up. A retry
			// of 0 or less returns false without running it, and the log line is written before
			// every attempt, including the first.
			for (int i = 0; i < retry; i++)
			{
				if (ok)
					break;
				LogService.Log("model.sdb未生成成功，正在第" + i + "次重试");
				int ret = GenerateModelsDb(targetPath);
				if (ret == 0)
				{
					ok = true;
				}
				else
					ok = false;
			}
			return ok;
		}

		/// <summary>
		/// 添加models.db文件
		/// </summary>
		/// <param name="filePath"></param>
		private int GenerateModelsDb(string filePath)
		{
			// filePath is the model folder, and the tool reads 3d.svf inside it. Returns -1 when
			// that file or the tool is missing or the process doesn't start; otherwise returns the
			// tool's exit code, where checkGenerateModelsDb treats 0 as success.
			filePath += @"\3d.svf";
			if (!File.Exists(filePath))
				return -1;
			var path = SystemUtil.GetRevitCreatePropDbToolsPath();
			if (!File.Exists(path))
				return -1;
			// Only paths that contain a space are quoted, because the arguments are joined into
			// one command-line string.
			var commandWord = new string[] { "--input",
				filePath.Contains(" ")?"\""+filePath+"\"":filePath, "--dbfilename", "model.sdb"
			};
			var startInfo = new ProcessStartInfo(path, string.Join(" ", commandWord))
			{
				CreateNoWindow = true,
				UseShellExecute = false,
				RedirectStandardError = true,
				RedirectStandardInput = true,
				RedirectStandardOutput = true
			};

			var proc = Process.Start(startInfo);
			if (proc == null) return -1;

			// Output and error are read asynchronously so the tool can't stall on a full
			// redirected pipe before WaitForExit returns. No handlers are attached, so the text is
			// discarded.
			proc.BeginOutputReadLine();
			proc.BeginErrorReadLine();
			proc.WaitForExit();
			var exitCode = proc.ExitCode;
			proc.Close();
			return exitCode;
		}

		/// <summary>
		/// 添加缩略图
		/// </summary>
		/// <param name="filePath"></param>
		public int GenerateThumbnail(string filePath)
		{
			// Same pattern as GenerateModelsDb, using the thumbnail tool and only the input
			// argument. Returns -1 when 3d.svf or the tool is missing or the process doesn't
			// start, else the exit code.
			filePath += @"\3d.svf";
			if (!File.Exists(filePath))
				return -1;

			var path = SystemUtil.GetRevitCreateThumbnailToolsPath();
			if (!File.Exists(path))
				return -1;

			var commandWord = new string[] { "--input", filePath.Contains(" ") ? "\"" + filePath + "\"" : filePath};
			var startInfo = new ProcessStartInfo(path, string.Join(" ", commandWord))
			{
				CreateNoWindow = true,
				UseShellExecute = false,
				RedirectStandardError = true,
				RedirectStandardInput = true,
				RedirectStandardOutput = true
			};

			var proc = Process.Start(startInfo);
			if (proc == null) return -1;

			proc.BeginOutputReadLine();
			proc.BeginErrorReadLine();
			proc.WaitForExit();

			var exitCode = proc.ExitCode;
			proc.Close();
			return exitCode;
		}

		private bool CheckLicense()
		{
			// A null or inactive license shows a blocking message box and returns false; the
			// Yes/No answer is not read.
			var license = BimApp.GetLicenseInfo();
			if (license == null || !license.IsActivated)
			{
				MessageBox.Show("未授权，请联系客服!", "授权", MessageBoxButton.YesNo, MessageBoxImage.Hand);
				return false;
			}

			return true;
		}
	}
}
