/*
 * Exports a Revit view to an svfzip package and fills a LocalModelInfoEntity with its local path,
 * relative URLs and block count. CreateUploadTask then registers the upload on the cloud or the
 * private platform, chosen by AppData.ApiKind, with the client number from AppData. Export must
 * run first, since the task takes its paths and file count from the entity it returns.
 */
using Autodesk.Revit.DB;
using RenreVia.BimEngine.Revit.Core.Api;
using RenreVia.BimEngine.Revit.Core.Common;
using RenreVia.BimEngine.Revit.Core.Model;
using Obmevan.ForgeEngine.Common.Formats.Svf.Revit;
using Obmevan.ForgeEngine.Revit;
using ResultEntity = ZenlaVia.Core.Model.ResultEntity;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Utils;
using System.Collections.Generic;
using System.IO;

namespace RenreVia.BimEngine.Revit.Service
{
    /// <summary>
    /// 模型轻量化：导出 svfzip，并在平台上新建上传任务（由桌面端按客户端编号上传）
    /// </summary>
    public class TransModelService
    {
        /// <summary>
        /// 导出当前视图到 localBasePath/subPath/modelName.svfzip
        /// </summary>
        public static LocalModelInfoEntity Export(Document document, View view, ICollection<ElementId> elementIds, List<FeatureType> features, string localBasePath, string subPath, string modelName)
        {
            // Example: localBasePath "D:\m", subPath "p\1" and modelName "A" give
            // D:\m\p\1\A.svfzip.
            string fullPath = Path.Combine(localBasePath, subPath, modelName + ".svfzip");
            ExportConfig config = new ExportConfig { TargetPath = fullPath, Features = features };
            // The progress callback writes each reported percentage to the day log.
            Exporter.ExportToSvf(config, document, view, elementIds, x => LogService.LogDay("export " + x + "%"));

            // The 3D URL is built from the view's name, not from modelName, and the 2D URL is left
            // empty.
            LocalModelInfoEntity info = new LocalModelInfoEntity
            {
                FullSvfZipFilePath = fullPath,
                Path = StringUtil.DealFilePath(subPath),
                UrlOf3D = StringUtil.DealFilePath(Path.Combine(subPath, view.Name + ".svf")),
                UrlOf2D = ""
            };
            // The block count is read only after DealPathUrl has run on the filled entity.
            info.DealPathUrl();
            info.FileTotalCount = info.ProcessZipFileBlockCount;
            return info;
        }

        /// <summary>
        /// 新建上传任务：云平台挂在树节点下，私有平台挂在项目目录下
        /// </summary>
        public static ResultEntity CreateUploadTask(LocalModelInfoEntity info, string modelName, string project, string treeid, int userid, string userName, string sourceFile)
        {
            // Both platforms receive the same fixed platform code.
            string platform = "11";
            if (AppData.IsApiKind2Cloud)
            {
                // The cloud call gets the path with a trailing "/" and a final 0, while the
                // private call below gets the bare path and the success count instead.
                return CloudBdipApi.CreatebimModelUploadTask(null, modelName, info.UrlOf3D, info.UrlOf2D, project, treeid, info.Path + "/",
                    userid, userName, platform, AppData.ClientNo, info.FileTotalCount, sourceFile, 0);
            }
            return TornetixApi.CreateLvmUploadTask(null, modelName, info.UrlOf3D, info.UrlOf2D, project, treeid, info.Path,
                userid, userName, platform, AppData.ClientNo, info.FileTotalCount, info.FileSuccessCount, sourceFile);
        }
    }
}
