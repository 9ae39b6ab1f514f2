/*
 * Converts DWG input files to SVF output, zips each result together with a copy of its source
 * file, and registers an upload task for it, reporting progress through named events. DwgModels is
 * the entry point: it checks the engine license, opens an engine session, saves the configuration,
 * and then picks the file list from AppData settings (cloud mode, selected files, or a folder
 * listing whose paths and tree ids come from JSON). Each file goes through StartExport, whose
 * result FeachLvmidOrTreeid reads to get the id that OpenUrl puts in a browser link. A lazily
 * created singleton and one shared cancellation token source hold the service state, and Running
 * is only a flag that Start and Stop toggle.
 */
using System;
using ZenlaVia.Core.Log;
using System.Threading;
using Obmevan.ForgeEngine.Dwg;
using ZenlaVia.Core.Libs.BimDwg.Config;
using System.Linq;
using Obmevan.ForgeEngine.Common.Formats.Svf.Dwg;
using Path = System.IO.Path;
using File = System.IO.File;
using FileInfo = System.IO.FileInfo;
using ZenlaVia.Core.Model.ModelTree;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Libs.BimDwg;
using ZenlaVia.Core.Model.Paths;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Upload;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Collections.Generic;
using System.Text;
using System.Windows;
using ZenlaVia.Core.Service.Trans;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.Dwg;
using Obmevan.Libs.License.Types;
using Newtonsoft.Json.Serialization;

namespace ZenlaVia.Core.Service
{
    public class DwgModelService : BaseService
    {
        /// <summary>
        /// Backing field for Instance; it is created on the first read and can be replaced through
        /// the setter.
        /// </summary>
        private static DwgModelService instance;
        /// <summary>
        /// 中断tocen来源
        /// </summary>
        private CancellationTokenSource _CancellationTokenSource;
        /// <summary>
        /// DwgModels raises all its progress events through whatever Instance holds at that moment,
        /// so an instance swapped in through the setter receives them.
        /// </summary>
        public static DwgModelService Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new DwgModelService();
                }
                return instance;
            }
            set
            {
                instance = value;
            }
        }

        /// <summary>
        /// 是否正在转换
        /// </summary>
        public bool Running { get; set; }

        #region start stop restart

        /// <summary>
        /// Sets Running only when a user is logged in (AppData.MyInfo is not null); nothing is
        /// converted or scheduled here.
        /// </summary>
        public void Start()
        {
            if (AppData.MyInfo != null)
            {
                if (!Running && AppData.MyInfo != null)
                {
                    this.Running = true;
                }
            }
        }


        /// <summary>
        /// Only clears Running; doCallback is not read.
        /// </summary>
        public void Stop(bool doCallback = true)
        {
            Running = false;
        }

        /// <summary>
        /// Running ends up true only if a user is logged in at the time of the call.
        /// </summary>
        public void Restart() 
        {
            Stop(false);
            Start();
        }
        #endregion
        #region Property
        /// <summary>
        /// Created on the first read and never replaced by this class, so every StartExport call
        /// from DwgModels takes its token from this one source.
        /// </summary>
        public CancellationTokenSource CancellationTokenSourceInstance { 
            get {
                if (_CancellationTokenSource == null)
                {
                    _CancellationTokenSource = new CancellationTokenSource();
                }
                return _CancellationTokenSource;
            } 
        }

        #endregion

        #region Dwg模型列表
        /// <summary>
        /// Dwg模型列表
        /// </summary>
        public ResultEntity DwgModels(AppConfig appConfig, ProjectInfoEntity selectedProjectInfo, string treeid, string lvmid = "")
        {
            // Only Let102 on bad input changes this result; per-file outcomes are reported through
            // events, not through the return value.
            ResultEntity result = new ResultEntity();
            // Rejects a null config, an empty input list or an empty treeid; a null
            // selectedProjectInfo is allowed and gives an empty project id.
            if (appConfig == null || appConfig.Local.InputFilesPath == null || appConfig.Local.InputFilesPath.Length == 0 || string.IsNullOrEmpty(treeid))
            {
                result.Let102();
            }
            else
            {
                //判断授权
                if (!CheckLicense())
                {
                    // Returns the untouched result after CheckLicense has shown its message box;
                    // no progress event is raised.
                    return result;
                }

                string projectid = selectedProjectInfo == null ? string.Empty : string.Concat(selectedProjectInfo.id);

                //相应的创建转换任务
                using (var sess = BimDwgApp.CreateSession())
                {
                    AppConfigManager.Save(appConfig);
                    // Progress starts at 10, and each successful file adds an equal integer share
                    // of the remaining 90: with 3 files, 90/3 = 30 each, giving 40, 70, 100; with
                    // 7 files, 90/7 = 12 each, so the total stops at 94.
                    int Percent = 10;//百分比
                    // PercentNode uses the InputFilesPath length as it stands here, before any
                    // FailList replacement and whatever number of entries the folder branch loops
                    // over.
                    int PercentNode = 90 / appConfig.Local.InputFilesPath.Length;

                    ModelData modelData = new ModelData();
                    modelData.Percent = Percent;

                    Instance.OnClickMouseInvoke("trans_model_dwg_start", modelData);
                    // Cleared by any exception or any result that is not OK; it decides whether
                    // the final event is success or fail.
                    bool success = true;
                    // Cloud mode converts InputFilesPath as given, without the FailList swap or
                    // the stop flag used below.
                    if (AppData.IsApiKind2Cloud)
                    {
                        //云机器
                        foreach (var inputfile in appConfig.Local.InputFilesPath)
                        {
                            ResultEntity subResult = new ResultEntity();
                            try
                            {
                                subResult = StartExport(projectid, appConfig.Local, inputfile, null, CancellationTokenSourceInstance.Token, treeid, lvmid);
                            }
                            catch (System.IO.IOException io)
                            {
                                // Only the stack trace is logged; subResult keeps its fresh
                                // default and the loop goes on to the next file.
                                LogService.Log(io.StackTrace);
                                success = false;
                            }
                            catch (Exception ex)
                            {
                                LogService.Log(ex.StackTrace);
                                success = false;
                            }
                            finally
                            {

                            }
                            // A doing event goes out after every file with the percent not yet
                            // advanced, and a second one follows a success with the new percent.
                            modelData.Percent = Percent;
                            Instance.OnClickMouseInvoke("trans_model_dwg_doing", modelData);
                            if (subResult.ReadIsOk())
                            {
                                Percent += PercentNode;//进度+

                                string theLvmidOrTreeid = FeachLvmidOrTreeid(subResult.data);

                                // The browser opens once per successful file, so a batch can open
                                // several pages.
                                if (AppData.isClickBrowser)
                                {
                                    OpenUrl(theLvmidOrTreeid, projectid);
                                }

                                modelData.AppendSuccess(inputfile);
                                modelData.Percent = Percent;
                                Instance.OnClickMouseInvoke("trans_model_dwg_doing", modelData);
                            }
                            else
                            {
                                modelData.AppendFail(inputfile);
                                success = false;
                            }
                        }
                    }
                    else
                    {
                        // ClickFiles and ClickFolder are tested separately; if FolderOrFiles is
                        // neither, no file is converted, success stays true, and the success event
                        // is sent.
                        if (AppData.FolderOrFiles == "ClickFiles")
                        {
                            //修复rvt 失败 再次发起rvt时，rvt 为fales集合
                            if (AppData.FailList != null)
                            {
                                List<string> FailList = AppData.FailList;
                                if (FailList.Count > 0)
                                {
                                    string[] inputFilesPath = FailList.ToArray();
                                    appConfig.Local.InputFilesPath = inputFilesPath;
                                }
                            }


                            foreach (var inputfile in appConfig.Local.InputFilesPath)
                            {
                                ResultEntity subResult = new ResultEntity();
                                try
                                {
                                    // With the stop flag set, StartExport is skipped and the loop
                                    // still walks the remaining files, each keeping an empty
                                    // result.
                                    if (AppData.isStopCreateUploadTask)
                                    {
                                        subResult = new ResultEntity();
                                    }
                                    else
                                    {
                                        subResult = StartExport(projectid, appConfig.Local, inputfile, null, CancellationTokenSourceInstance.Token, treeid, lvmid);
                                    }

                                }
                                catch (System.IO.IOException io)
                                {
                                    LogService.Log(io.StackTrace);
                                    success = false;
                                }
                                catch (Exception ex)
                                {
                                    LogService.Log(ex.StackTrace);
                                    success = false;
                                }
                                finally
                                {

                                }
                                modelData.Percent = Percent;
                                Instance.OnClickMouseInvoke("trans_model_dwg_doing", modelData);
                                if (subResult.ReadIsOk())
                                {
                                    Percent += PercentNode;//进度+

                                    string theLvmidOrTreeid = FeachLvmidOrTreeid(subResult.data);

                                    if (AppData.isClickBrowser)
                                    {
                                        OpenUrl(theLvmidOrTreeid, projectid);
                                    }

                                    modelData.AppendSuccess(inputfile);
                                    modelData.Percent = Percent;
                                    Instance.OnClickMouseInvoke("trans_model_dwg_doing", modelData);
                                }
                                else
                                {
                                    modelData.AppendFail(inputfile);
                                    success = false;
                                }
                            }
                        }

                        // Each jsonFiles entry carries a fid and a base64 inputFilePath, and the
                        // dataInfo JSON maps each fid to a tree id that overwrites the treeid
                        // parameter for that file.
                        if(AppData.FolderOrFiles == "ClickFolder")
                        {
                            // { 文件neid ： treeneid }
                            // { 文件neid ： inputfile }
                            JArray jsonFiles = AppData.jsonFiles;
                            // The cast throws if dataInfo is not a JSON object, and a fid missing
                            // from it makes the indexer give null, so the ToString call, which is
                            // outside the try, throws out of DwgModels.
                            JObject DataInfo = (JObject)JsonConvert.DeserializeObject(AppData.dataInfo);
                            for (int i = 0; i < jsonFiles.Count; i++)
                            {
                                string fileNeid = jsonFiles[i]["fid"].ToString();
                                treeid = DataInfo[fileNeid].ToString();                            
                                string inputfile = jsonFiles  [i]["inputFilePath"].ToString();
                                // Decoded before use because the listing stores paths in base64.
                                inputfile = UnBase64String(inputfile);


                                ResultEntity subResult = new ResultEntity();
                                try
                                {
                                    if (AppData.isStopCreateUploadTask)
                                    {
                                        subResult = new ResultEntity();
                                    }
                                    else
                                    {
                                        subResult = StartExport(projectid, appConfig.Local, inputfile, null, CancellationTokenSourceInstance.Token, treeid, lvmid);
                                    }

                                }
                                catch (System.IO.IOException io)
                                {
                                    LogService.Log(io.StackTrace);
                                    success = false;
                                }
                                catch (Exception ex)
                                {
                                    LogService.Log(ex.StackTrace);
                                    success = false;
                                }
                                finally
                                {

                                }
                                modelData.Percent = Percent;
                                Instance.OnClickMouseInvoke("trans_model_dwg_doing", modelData);
                                if (subResult.ReadIsOk())
                                {
                                    Percent += PercentNode;//进度+

                                    string theLvmidOrTreeid = FeachLvmidOrTreeid(subResult.data);
                                    
                                    if (AppData.isClickBrowser)
                                    {
                                        OpenUrl(theLvmidOrTreeid, projectid);
                                    }

                                    modelData.AppendSuccess(inputfile);
                                    modelData.Percent = Percent;
                                    Instance.OnClickMouseInvoke("trans_model_dwg_doing", modelData);
                                }
                                else
                                {
                                    modelData.AppendFail(inputfile);
                                    success = false;
                                }
                            }
                        }
                    }

                    // Sets the final percent and sends one closing event, success or fail, for the
                    // whole batch.
                    modelData.Percent = Percent;
                        if (success)
                        {
                            Instance.OnClickMouseInvoke("trans_model_dwg_success", modelData);
                        }
                        else
                        {
                            Instance.OnClickMouseInvoke("trans_model_dwg_fail", modelData);
                        }
                }
            }
            return result;
        }
        /// <summary>
        /// Base64String解码
        /// </summary>
        /// <param name="value">Base64String值</param>
        /// <returns></returns>
        public static string UnBase64String(string value)
        {
            // Null or empty gives an empty string; otherwise the base64 is decoded to bytes and
            // read as UTF-8, so "YQ==" gives "a". Input that is not valid base64 makes
            // Convert.FromBase64String throw FormatException.
            if (value == null || value == "")
            {
                return "";
            }
            else
            {
                var bytes = Convert.FromBase64String(value);
                return Encoding.UTF8.GetString(bytes);
            }
        }
        #endregion


        #region Dwg 公共方法 
        /// <summary>
        /// 导出Dwg模型并创建上传任务
        /// </summary>
        /// <param name="localConfig"></param>
        /// <param name="inputfilePath"></param>
        /// <param name="progressCallback"></param>
        /// <param name="cancellationToken"></param>
        private ResultEntity StartExport(string projectid, AppLocalConfig localConfig, string inputfilePath, Action<int> progressCallback, CancellationToken cancellationToken, string treeid, string lvmid = "")
        {
            // Exports one file to SVF, adds its source, zips the folder, and returns the result of
            // creating the upload task; export errors propagate to the caller's per-file catch.
            ResultEntity result = new ResultEntity();
            using (var rlog = new RuntimeLog())
            {
                // The output location is built from the local base path, the API kind, the user id
                // and the current year-month; a null AppData.MyInfo throws here.
                var pathEntity = new PathEntity()
                {
                    LocalBasePath = AppData.LocalModelFullPath,
                    ApiKind = AppData.ApiKind,
                    UserId = Convert.ToString(AppData.MyInfo.id),
                    SubPathYearMonth = DateUtil.CurrentYearMonth(),
                };
                // The path has no extension: it is the folder that receives the SVF output, and
                // the same path plus ".zip" becomes the archive.
                var targetPath = pathEntity.GetFullSvfZipFilePathWithOutExt();
                var filename = FileAccessHelper.GetFileOralName(inputfilePath);


                // The font directory is created before it is passed to the exporter as a font
                // search path.
                var fontPath = DriverUtil.PragramData_RenreVia_BimEngineDwg_CLI_Fonts;
                FileAccessHelper.CreateDirectory(fontPath);
                var exportCfg = new ExportConfig();
                exportCfg.InputFilePath = inputfilePath;
                exportCfg.TargetPath = targetPath;
                // Every feature listed in the local config is switched on; features not listed are
                // absent from the dictionary.
                exportCfg.Features = localConfig.Features.ToDictionary(x => x, x => true);
                // Export tracing goes into the RuntimeLog, which is disposed when the using block
                // ends.
                exportCfg.Trace = rlog.Log;
                //添加字体目录
                exportCfg.FontPath = new List<string>() { fontPath };

                // The database add-in is added only if its executable exists, and it gets "-i"
                // plus the target folder as arguments.
                var plugin = SystemUtil.GetRevitCreatePropDbToolsPath();
                if (System.IO.File.Exists(plugin))
                {
                    exportCfg.Addins.Add(new ExportPlugin(FeatureType.Database, plugin, new[] { "-i", exportCfg.TargetPath }));
                }

                var leafletPlugin = SystemUtil.GetCreateLeafletCLIToolsPath();
                if (System.IO.File.Exists(leafletPlugin))
                {
                    // The HTML add-in is registered the same way but marked OnlyFor2D.
                    exportCfg.Addins.Add(new ExportPlugin(FeatureType.Html, leafletPlugin, new[] { "-i", exportCfg.TargetPath }) { OnlyFor2D = true });
                }

                try
                {
                    // Progress values are cast to int and forwarded only when a callback was
                    // given; the token lets the shared source cancel the export.
                    Exporter.ExportToSvf(exportCfg, x =>
                    {
                        if (progressCallback != null) progressCallback((int)x);
                    }, cancellationToken);
                }
                catch (Exception)
                {
                    throw;
                }
                    
                //附加源模型文件
                FileInfo file = new FileInfo(inputfilePath);
                string orgfile = Path.Combine(targetPath, "sourcemodel-" + file.Name);
                FileAccessHelper.CreateFileDirectory(orgfile);
                FileAccessHelper.CopyFile(inputfilePath, orgfile);

                var zfpath = targetPath + ".zip";
                // Any earlier archive at the same path is deleted first, so ZipDirectory writes a
                // new one.
                FileAccessHelper.DeleteFile(zfpath);
                ZipUtil.ZipDirectory(targetPath, zfpath);
                var localModel = TransModelService.Instance.FetchLocalModelInfo(AppData.LocalModelFullPath, targetPath, zfpath);

                // The upload task result becomes the return value, and DwgModels reads its data
                // through FeachLvmidOrTreeid.
                result = ModelTransUploadService.Instance.CreateLvmUploadTask(string.Empty, localModel, Commons.ConstantDefine.ModelUploadType.模型新建, filename, projectid, treeid, lvmid, AppData.MyInfo.id, AppData.MyInfo.lastname, "", "11", 3);
            }
            return result;
        }

        /// <summary>
        /// 打开浏览器查看
        /// </summary>
        /// <param name="lvmid"></param>
        /// <param name="projectid"></param>
        /// <returns></returns>
        public bool OpenUrl(string theLvmidOrTreeid, string projectid)
        {
            // The URL carries the login id, password, user id, the given id (null becomes empty)
            // and the project id; the method returns whatever BrowserHelper reports.
            var url = AppData.Get_BdipServerVerifyLoginUrl(AppData.MyInfo.loginid, AppData.MyInfo.password, Convert.ToString(AppData.MyInfo.id), theLvmidOrTreeid??"", projectid);
            var ok = BrowserHelper.OpenBrowserUrl(url);
            return ok;
        }

        /// <summary>
        /// 返回结果
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public string FeachLvmidOrTreeid(object data)
        {
            // First tries to deserialize the data as UploadTaskEntity, then falls back to reading
            // it as a JToken. Cloud mode takes treeid and other modes take lvmid. Empty is
            // returned when neither reading succeeds, and a JToken without the key throws on
            // ToString.
            var lvmid = "";
            var obj1 = JsonHelper.Deserialize<UploadTaskEntity>(data);
            if (obj1 != null)
            {
                if (AppData.IsApiKind2Cloud)
                {
                    lvmid = Convert.ToString(obj1.treeid);
                }
                else 
                {
                    lvmid = Convert.ToString(obj1.lvmid);
                }
            }
            else
            {
                var obj2 = data as JToken;
                if (obj2 != null)
                {
                    if (AppData.IsApiKind2Cloud)
                    {
                        lvmid = obj2["treeid"].ToString();
                    }
                    else
                    {
                        lvmid = obj2["lvmid"].ToString();
                    }
                }
            }
            return lvmid;
        }
        #endregion

        #region  Dwg 私有方法 

        /// <summary>
        /// Returns false when the license info is null or not activated, after showing an error box
        /// whose button choice is not read.
        /// </summary>
        private bool CheckLicense()
        {
            LicenseInfo lc = BimDwgApp.GetLicenseInfo(true, null);
            if (lc == null || !lc.IsActivated)
            {
                MessageBox.Show(
                 "未授权，请联系客服!",
                "授权"
                , MessageBoxButton.YesNo, MessageBoxImage.Error);
                return false;
            }
            return true;
        }
        #endregion


        #region  测试方法 

        /// <summary>
        /// Overwrites the global AppData API kind, code, user and model path, then converts one
        /// fixed file with a fixed feature list and only the database add-in. It creates no zip and
        /// no upload task and returns an empty ResultEntity.
        /// </summary>
        public ResultEntity testA(bool useDefaultFontName = true)
        {
            AppData.ApiKind = "2";
            AppData.BdipCode = "Sylalix";
            AppData.MyInfo = new Model.Api.UserDto() { id = 6};
            AppData.LocalModelFullPath = @"E:\RenreVia\Nginx\html\filebim\wendang";
            string inputfile = @"F:\模型\test3.dwg";
            Action<int> progressCallback = null;

            CancellationTokenSource cancellationTokenSource = new CancellationTokenSource();

  
            List<FeatureType> features = new List<FeatureType>(){
                FeatureType.Geometry,
                FeatureType.Html,
                FeatureType.Fonts,
                FeatureType.Attribute,
                FeatureType.Text,
                FeatureType.Plugin,
                FeatureType.Database };
            

            ResultEntity result = new ResultEntity();
            //相应的创建转换任务
            using (var sess = BimDwgApp.CreateSession())
            {
                using(var rlog = new RuntimeLog())
                {
                    var pathEntity = new PathEntity()
                    {
                        LocalBasePath = AppData.LocalModelFullPath,
                        ApiKind = AppData.ApiKind,
                        UserId = Convert.ToString(AppData.MyInfo.id),
                        SubPathYearMonth = DateUtil.CurrentYearMonth(),
                    };
                    var targetPath = pathEntity.GetFullSvfZipFilePathWithOutExt();
                    var filename = FileAccessHelper.GetFileOralName(inputfile);


                    string fontPath = DriverUtil.PragramData_RenreVia_BimEngineDwg_CLI_Fonts;
                    FileAccessHelper.CreateDirectory(fontPath);
                
                    var exportCfg = new ExportConfig();
                    exportCfg.InputFilePath = inputfile;
                    exportCfg.TargetPath = targetPath;
                    exportCfg.Features = features.ToDictionary(x => x, x => true);
                    exportCfg.Trace = rlog.Log;

                    //添加字体目录
                    exportCfg.FontPath = new List<string>() { fontPath };

                    var plugin = SystemUtil.GetRevitCreatePropDbToolsPath();
                    if(System.IO.File.Exists(plugin))
                    {
                        exportCfg.Addins.Add(new ExportPlugin(FeatureType.Database, plugin, new[] {"-i", exportCfg.TargetPath}));
                    }

                    // Runs the export inside the session and log scopes, using its own token
                    // source instead of the shared one.
                    Exporter.ExportToSvf(exportCfg, x =>
                    {
                        if (progressCallback != null) progressCallback((int)x);
                    }, cancellationTokenSource.Token);
                }
            }

            return result;
        }

        #endregion
    }
}
