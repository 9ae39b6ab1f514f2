/*
 * One entry of an update list, with its kind, mode, two version numbers, download URL and its
 * download and install states. NeedDownload and NeedInstall compare Ver1 and Ver2 with the running
 * app's numbers and then check those states. Merge copies description fields from another entry
 * while keeping this entry's versions and states. UpdateListEntity calls these methods for each of
 * its items.
 */
using System;
using ZenlaVia.Core.Commons;


namespace ZenlaVia.Core.Model.Update
{
    public class UpdateItemEntity
    {
        public String Id { get; set; }
        public ConstantDefine.AutoUpdateKind Kind { get; set; }
        public ConstantDefine.AutoUpdateMode Mode { get; set; }

        public ConstantDefine.DownloadState DownState { get; set; }
        public ConstantDefine.InstallState Install { get; set; }


        public String Info { get; set; }
        public int Ver1 { get; set; }
        public int Ver2 { get; set; }
        public string Url { get; set; }
        public String CreateTime { get; set; }
        public String UpdateTime{ get; set; }

        /// <summary>
        /// 暂时未启用
        /// 1.无需下载
        /// 2.已经下载 暂无行为
        /// </summary>
        public String DownFilePath { get; set; }

        /// <summary>
        /// 判断是否需要下载 
        /// 强制升级模式下 且 当前整体程序版本号大于上一个Item的程序版本 才需要更新
        /// </summary>
        /// <param name="appVer1"></param>
        /// <param name="appVer2"></param>
        /// <returns></returns>
        public bool NeedDownload(int appVer1, int appVer2)
        {
            // Ver1 may equal the app's first number, but Ver2 must be strictly greater. For
            // example, an item at 2/50 against app 2/49 needs a download unless it is already
            // 下载成功. An item at 2/49 never needs one.
            return this.Ver1 >= appVer1 && this.Ver2 > appVer2 && !(ConstantDefine.DownloadState.下载成功 == this.DownState);
        }



        /// <summary>
        /// 判断是否需要安装
        /// 是否完成下载 且未处于安装成功状态
        /// </summary>
        /// <param name="appVer1"></param>
        /// <param name="appVer2"></param>
        /// <returns></returns>
        public bool NeedInstall(int appVer1, int appVer2)
        {
            // Uses the same version test as NeedDownload, but also requires 下载成功 and excludes
            // 安装成功.
            return this.Ver1 >= appVer1 && this.Ver2 > appVer2 && this.HasDownloadSuccess && !(ConstantDefine.InstallState.安装成功 == this.Install);
        }

        /// <summary>
        /// 是否已经下载成功
        /// </summary>
        public bool HasDownloadSuccess
        {
            get
            {
                return ConstantDefine.DownloadState.下载成功 == this.DownState;
            }
        }


        /// <summary>
        /// 是否已经安装成功
        /// </summary>
        public bool HasInstallSuccess
        {
            get
            {
                return ConstantDefine.InstallState.安装成功 == this.Install;
            }
        }

        /// <summary>
        /// 是否已经下载异并安装成功
        /// </summary>
        public bool HasAllSuccess
        {
            get{
                return HasDownloadSuccess && HasInstallSuccess;
            }
        }

        /// <summary>
        /// 合并新老版本内容
        /// </summary>
        /// <param name="item">老的版本信息</param>
        /// <returns></returns>
        public UpdateItemEntity Merge(UpdateItemEntity item)
        {
            // A null argument leaves this entry unchanged. Only Info, Url, Kind and Mode are
            // copied; Id, versions, states and times stay as they are.
            if (item == null) return this;
            this.Info = item.Info;
            this.Url = item.Url;
            this.Kind = item.Kind;
            this.Mode = item.Mode;
            return this;
        }
    }
}
