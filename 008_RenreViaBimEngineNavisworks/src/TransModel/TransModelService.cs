/*
 * Handles what comes after conversion. OpenView unpacks the .svfzip package into a folder of the
 * same name and copies the model's source file. FetchLocalModelInfo asks the shared core for the
 * view URLs and slice counts. CreateLvmUploadTask registers the upload with the platform. The task
 * goes to the cloud API or to BdipApi depending on AppData.IsApiKind2Cloud, and only the BdipApi
 * path carries the upload-type suffix, the uploaded count and initPerm. The remaining methods only
 * forward to ZenlaVia.Core services.
 */
using RenreVia.BimEngine.Navisworks.Constant;
using RenreVia.BimEngine.Navisworks.Core.Api;
using RenreVia.BimEngine.Navisworks.Core.Common;
using RenreVia.BimEngine.Navisworks.Core.Model;
using RenreVia.BimEngine.Navisworks.Utility;
using System.IO;

namespace RenreVia.BimEngine.Navisworks.TransModel
{
    /// <summary>
    /// 轻量化结果的整理与上传任务：解包、本地模型信息、在平台创建上传任务（文件由 RenreVia 桌面端上传）
    /// </summary>
    public class TransModelService
    {
        private static TransModelService instance;

        /// <summary>
        /// Created on first read. The setter replaces the shared instance, and setting null makes
        /// the next read create a new one.
        /// </summary>
        public static TransModelService Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new TransModelService();
                }
                return instance;
            }
            set
            {
                instance = value;
            }
        }

        /// <summary>
        /// 是否为 Base64 文本（与桌面端检查客户端编号的同一检查）
        /// </summary>
        public bool IsBase64(string value, out byte[] bytes)
        {
            return ZenlaVia.Core.Service.InstallService.Instance.IsBase64(value, out bytes);
        }

        /// <summary>
        /// 公钥加密
        /// </summary>
        public string RSAEncrypt(string publickey, string content)
        {
            return ZenlaVia.Core.Service.ProjecModelService.Instance.RSAEncrypt(publickey, content);
        }

        /// <summary>
        /// 解开轻量化包到同名目录，并把模型的源文件复制到源文件目录
        /// </summary>
        /// <param name="pathEntity">路径</param>
        /// <param name="openView">解开后打开该目录查看</param>
        public UploadFileEntity OpenView(PathEntity pathEntity, bool openView)
        {
            string svfZipFilePath = pathEntity.GetFullSvfZipFilePath("");
            string dir = pathEntity.GetFullSvfZipFilePathWithOutExt();
            // File.Exists is checked first, so UnZip is only called on an existing package. In
            // either failure case an empty entity comes back with both paths unset.
            if (!File.Exists(svfZipFilePath) || !ZipUtil.UnZip(svfZipFilePath, dir))
            {
                return new UploadFileEntity();
            }

            string sourceFile = pathEntity.OralSourceFile;
            string newSourceFile = null;
            // The source file is copied only when it exists, so otherwise SourceFileFullPath stays
            // null.
            if (File.Exists(sourceFile))
            {
                newSourceFile = pathEntity.GetFullNewSourceFilePath();
                // Overwrite is on, so a second run replaces the copy made by the first.
                File.Copy(sourceFile, newSourceFile, true);
            }
            if (openView)
            {
                BrowserHelper.OpenBrowserUrl(dir);
            }
            // ZipFileFullPath holds the unpacked folder, not the .svfzip file itself.
            return new UploadFileEntity { SourceFileFullPath = newSourceFile, ZipFileFullPath = dir };
        }

        /// <summary>
        /// 本地模型信息：三维/二维视图地址和上传分块数
        /// </summary>
        public LocalModelInfoEntity FetchLocalModelInfo(string filePathBase, string fileFullPath, string fullSvfZipFilePath)
        {
            return ZenlaVia.Core.Service.TransModelService.Instance.FetchLocalModelInfo(filePathBase, fileFullPath, fullSvfZipFilePath);
        }

        /// <summary>
        /// 在平台创建上传任务：云端建模型树节点，监管平台建项目模型（模型更新、资料更新带上原模型）
        /// </summary>
        public ResultEntity CreateLvmUploadTask(LocalModelInfoEntity localModelInfoEntity,
            ConstantDefine.ModelUploadType uploadType, string modelName, string project, string treeid,
            string lvmid, int userid, string userName, string sourceFile, int initPerm)
        {
            string platform = "11"; //客户端平台类型
            int totalSliceCount = localModelInfoEntity.FileTotalCount; //总的切片数
            int uploadedSliceCount = localModelInfoEntity.FileSuccessCount; //已上传的源文件文件数
            string clientNo = AppHelper.ClientNo;
            int uploadMode = (int)ConstantDefine.UploadMode.Naviswork;

            // For the cloud platform the URLs become relative to Path, and Path gets a trailing
            // slash. For example, Path "a/b" and UrlOf3D "a/b/3d/x.svf" become "/3d/x.svf" and
            // "a/b/". The caller's entity is changed in place.
            if (AppData.IsApiKind2Cloud)
            {
                if (!string.IsNullOrEmpty(localModelInfoEntity.UrlOf3D) && !string.IsNullOrEmpty(localModelInfoEntity.Path))
                {
                    localModelInfoEntity.UrlOf3D = localModelInfoEntity.UrlOf3D.Replace(localModelInfoEntity.Path, "");
                }
                if (!string.IsNullOrEmpty(localModelInfoEntity.UrlOf2D) && !string.IsNullOrEmpty(localModelInfoEntity.Path))
                {
                    localModelInfoEntity.UrlOf2D = localModelInfoEntity.UrlOf2D.Replace(localModelInfoEntity.Path, "");
                }
                if (!string.IsNullOrEmpty(localModelInfoEntity.Path))
                {
                    localModelInfoEntity.Path = localModelInfoEntity.Path + "/";
                }
                // In this branch the upload type, lvmid, uploadedSliceCount and initPerm are not
                // sent, and null goes in place of the model id.
                return CloudBdipApi.CreatebimModelUploadTask(null, modelName,
                    localModelInfoEntity.UrlOf3D, localModelInfoEntity.UrlOf2D, project, treeid, localModelInfoEntity.Path,
                    userid, userName, platform, clientNo, totalSliceCount, sourceFile, uploadMode);
            }

            // Other upload types send an empty id. A model update sends lvmid "123" as
            // "123@#@version", and a data update sends it as "123@#@noversion".
            string lvmidModel = string.Empty;
            if (uploadType == ConstantDefine.ModelUploadType.模型更新)
            {
                lvmidModel = lvmid + "@#@version";
            }
            if (uploadType == ConstantDefine.ModelUploadType.资料更新)
            {
                lvmidModel = lvmid + "@#@noversion";
            }
            return BdipApi.CreateLvmUploadTask(lvmidModel, modelName,
                localModelInfoEntity.UrlOf3D, localModelInfoEntity.UrlOf2D, project, treeid, localModelInfoEntity.Path,
                userid, userName, platform, clientNo, totalSliceCount, uploadedSliceCount, sourceFile, uploadMode, initPerm);
        }
    }
}
