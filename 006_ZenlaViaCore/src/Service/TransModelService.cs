/*
 * Builds the metadata for a local model folder and registers an upload task for it with a server
 * API. FetchLocalModelInfo lists the folder's files, collects the .svf and .f2d paths relative to
 * a base, and returns a LocalModelInfoEntity. CreateLvmUploadTask takes such an entity and sends
 * its path, URLs and slice count to CloudBdipApi or BdipApi, chosen by AppData.IsApiKind2Cloud.
 * Each API is given a different shape of path data or lvmid.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Api;
using ZenlaVia.Core.Model.Upload;
using System.IO;
namespace ZenlaVia.Core.Service
{
    public class TransModelService
    {
        /// <summary>
        /// Lazily created singleton behind Instance; the setter allows replacing it.
        /// </summary>
        private static TransModelService instance;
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
        /// 新建待上传的模型转换任务
        /// </summary>
        public ResultEntity CreateLvmUploadTask(LocalModelInfoEntity localModelInfoEntity,
            ConstantDefine.ModelUploadType uploadMode, string modelName,string project,string treeid,
            string lvmid,int userid,string userName, string sourceFile,int uploadModeX)
        {
            string platform = "1"; //客户端平台类型
            // FileTotalCount is the value FetchLocalModelInfo sets from ProcessZipFileBlockCount.
            int totalSliceCount = localModelInfoEntity.FileTotalCount; //总的切片数
            int uploadedSliceCount = localModelInfoEntity.FileSuccessCount; //已上传的源文件文件数
            string clientNo= AppData.ClientNo;
            string lvmidModel = string.Empty;
            // Both API calls receive "11" as the platform value.
            platform = "11";
            #region 新建转换任务
            ResultEntity respData = null;
            // The cloud branch edits the passed entity in place, so the caller sees the changed
            // values. For example, Path proj/m and UrlOf3D proj/m/a.svf become /a.svf and proj/m/.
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
                    // The slash is appended only after both replacements, because they must match
                    // Path without it.
                    localModelInfoEntity.Path = localModelInfoEntity.Path + "/";
                }
                // The cloud API gets null in place of an lvmid and no uploaded-slice count;
                // uploadMode is not used in this branch.
                respData = CloudBdipApi.CreatebimModelUploadTask(null, modelName,
                localModelInfoEntity.UrlOf3D, localModelInfoEntity.UrlOf2D, project, treeid, localModelInfoEntity.Path,
                userid,
                userName, platform, clientNo, totalSliceCount, sourceFile, uploadModeX);
            }
            else
            {
                // 模型更新 appends @#@version and 资料更新 appends @#@noversion to lvmid; any other upload
                // mode sends an empty lvmid.
                if (uploadMode == ConstantDefine.ModelUploadType.模型更新)
                {
                    lvmidModel = lvmid + "@#@version";
                }
                if (uploadMode == ConstantDefine.ModelUploadType.资料更新)
                {
                    lvmidModel = lvmid + "@#@noversion";
                }
                respData = BdipApi.CreateLvmUploadTask(lvmidModel, modelName,
                localModelInfoEntity.UrlOf3D, localModelInfoEntity.UrlOf2D, project, treeid, localModelInfoEntity.Path,
                userid,
                userName, platform, clientNo, totalSliceCount, uploadedSliceCount, sourceFile,uploadModeX);
            }
            return respData;

            #endregion

          
        }
        /// <summary>
        /// 读取本地模型文件信息
        /// </summary>
        /// <param name="filePathBase">待查路径根</param>
        /// <param name="fileFullPath">文件夹路径</param>
        /// <param name="fullSvfZipFilePath">生成的SVFZip文件根路径</param>
        /// <returns></returns>
        public LocalModelInfoEntity FetchLocalModelInfo(string filePathBase,//待查路径根
            string fileFullPath,//文件夹路径
            string fullSvfZipFilePath//svfzip根路径
            )
        {
            string path = Utils.StringUtil.DealFilePath(filePathBase, fileFullPath, false);
            List<FileInfo> lstFileInfos = Utils.FileAccessHelper.FindAllSubFile(fileFullPath, null, true);
            // With no files found, the method returns early with zero counts and empty URLs, and
            // DealPathUrl is not run.
            if (lstFileInfos == null || lstFileInfos.Count == 0)
            {
                return new LocalModelInfoEntity
                {
                    FullSvfZipFilePath = fullSvfZipFilePath,
                    FileTotalCount = 0,
                    FileSuccessCount = 0,
                    Path = path,
                    UrlOf3D = "",
                    UrlOf2D = ""
                };
            }
            string urlOf3D = string.Empty;
            string urlOf2D = string.Empty;
            foreach (var item in lstFileInfos)
            {
                // Contains matches .svf anywhere in the full name, and each match overwrites
                // urlOf3D, so the last matching file in the list wins.
                if (item.FullName.Contains(".svf"))
                    urlOf3D = Utils.StringUtil.DealFilePath(filePathBase, item.FullName, false);
                // Each .f2d path is made relative, passed through PrependPath and followed by a
                // comma. Two files give something like a.f2d,b.f2d, after the trailing comma is
                // cut off below.
                if (item.FullName.Contains(".f2d"))
                    urlOf2D +=Utils.StringUtil.PrependPath(
                        Utils.StringUtil.DealFilePath(filePathBase, item.FullName, false))+",";
            }
            if (urlOf2D.Length > 0)
                urlOf2D = urlOf2D.Substring(0, urlOf2D.Length - 1);

            var loacalModelInfo= new LocalModelInfoEntity
            {
                FullSvfZipFilePath = fullSvfZipFilePath,
                FileTotalCount = lstFileInfos == null ? 0 : lstFileInfos.Count,
                FileSuccessCount = 0,
                Path = path,
                UrlOf3D = urlOf3D,
                UrlOf2D = urlOf2D
            };
            #region 文件夹直传大量文件处理
            // The count is raised by one before DealPathUrl runs. The value finally returned is
            // ProcessZipFileBlockCount as left by DealPathUrl.
            loacalModelInfo.FileTotalCount++;
            loacalModelInfo.DealPathUrl();
            loacalModelInfo.FileTotalCount = loacalModelInfo.ProcessZipFileBlockCount;
            #endregion
            return loacalModelInfo;
        }



    }
}
