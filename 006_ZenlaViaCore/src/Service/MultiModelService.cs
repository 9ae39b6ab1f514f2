/*
 * Builds combined model packages on the local disk and hands them to the upload service.
 * MergeModels loads two or more local SVF models, scales each into the first model's units, writes
 * them into one document and copies each model's side folders. It then runs an external tool to
 * create model.sdb, zips the folder, creates an upload task and opens the result in the browser.
 * DiffModels loads a base and an increment model, classifies leaf nodes by ExternalId through
 * CompareModel, and rebuilds them under five coloured groups with ImportNodeWithPath. It then
 * follows the same database, zip, upload and browser steps. Both methods report progress through
 * OnClickMouseInvoke on the shared Instance and do their work only after CheckLicense passes,
 * inside a BimApp session.
 */
using Obmevan.ForgeAuthor.Svf;
using Obmevan.ForgeAuthor.Svf.Types;
using Obmevan.ForgeEngine.Types.Geometry;
using Obmevan.ForgeEngine.Types.Misc;
using Obmevan.Libs.License.Types;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Libs.Bim;
using ZenlaVia.Core.Log;
using ZenlaVia.Core.Model;
using ZenlaVia.Core.Model.ModelTree;
using ZenlaVia.Core.Model.Paths;
using ZenlaVia.Core.Model.Upload;
using ZenlaVia.Core.Service.Trans;
using ZenlaVia.Core.Utils;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows;

namespace ZenlaVia.Core.Service
{
    /// <summary>
    /// Holds a lazily created shared instance and a Running flag; DiffModels additionally switches
    /// the static SvfDocument.EnabledAdvancedMeshCompare flag on and off around its work.
    /// </summary>
    public class MultiModelService : BaseService
    {
        /// <summary>
        /// Backing field for Instance, created on the first read of Instance and replaceable
        /// through its setter.
        /// </summary>
        private static MultiModelService instance;
        /// <summary>
        /// The first read constructs the instance; later reads return the same object until the
        /// setter assigns another one.
        /// </summary>
        public static MultiModelService Instance
        {
            get
            {
                if (instance == null) instance = new MultiModelService();
                return instance;
            }
            set { instance = value; }
        }


        /// <summary>
        /// 是否运行
        /// </summary>
        public bool Running { get; set; }

        /// <summary>
        /// Sets Running to true only when AppData.MyInfo holds a current user and the service is
        /// not already running; otherwise nothing changes.
        /// </summary>
        public void Start()
        {
            if (AppData.MyInfo != null)
            {
                if (!this.Running)
                {
                    if (AppData.MyInfo != null)
                    {
                        this.Running = true;
                    }
                }
            }
        }

        /// <summary>
        /// Clears Running unconditionally.
        /// </summary>
        public void Stop(bool doCallback = true)
        {
            this.Running = false;
        }

        /// <summary>
        /// Runs Stop then Start, so Running ends true only if AppData.MyInfo holds a current user
        /// at that moment.
        /// </summary>
        public void Restart()
        {
            this.Stop(false);
            this.Start();
        }



        /// <summary>
        /// 合并模型
        /// </summary>
        public ResultEntity MergeModels(string modelName, List<PropertyNodeItem> selectedModelList, ProjectInfoEntity selectedProjectInfo, string treeid, string lvmid = "")
        {
            ResultEntity retVal = new ResultEntity();
            // At least two models and a non-empty treeid are required; otherwise the result is
            // marked with Let102 and returned before the license check or any file work.
            if (selectedModelList == null || selectedModelList.Count < 2 || string.IsNullOrEmpty(treeid))
            {
                retVal.Let102();
                return retVal;
            }

            // A missing project becomes an empty project id, which is still passed on to the
            // upload task and the browser URL.
            string projectid = selectedProjectInfo == null ? string.Empty : selectedProjectInfo.id + "";

            // When the license check fails, after it has shown its message box, the result is
            // marked with Let103 and returned.
            if (CheckLicense())
            {
                //生成路径参考全局路径规则
                string svfFullName1;

                // The output location follows the shared path rule built from the local model
                // root, API kind, user id and current year-month; the value serves as the merged
                // SVF folder and, with .zip appended, as the package file.
                PathEntity pathEntity = new PathEntity()
                {
                    LocalBasePath = AppData.LocalModelFullPath,
                    ApiKind = AppData.ApiKind,
                    UserId = AppData.MyInfo.id + "",
                    SubPathYearMonth = DateUtil.CurrentYearMonth()
                };
                svfFullName1 = pathEntity.GetFullSvfZipFilePathWithOutExt();

                // All SVF loading, merging and tool runs happen inside this session, which is
                // disposed when the merge finishes or fails.
                using (BimApp.CreateSession())
                {
                    int percentage = 0;
                    // Progress weights: the per-model loop shares 50 points by integer division,
                    // then 40 for saving, 5 for the database check, 4 for zipping and 1 after a
                    // successful upload. With 3 models each step adds 16, so the reported values
                    // are 16, 32, 48, then 88, 93, 97 and finally 98.
                    int subPercentage = 50 / selectedModelList.Count;
                    int modelDocPercentage = 40;
                    int dbCheckPercentage = 5;
                    int zipPercentage = 4;
                    int fetchLocalModelPercentage = 1;

                    using (var resultDoc = new SvfDocument())
                    {
                        // Any exception while loading, merging or saving is logged and swallowed
                        // here; the database check below then decides the outcome, since without
                        // 3d.svf every tool attempt returns -1 and the method ends with
                        // LetNetError.
                        try
                        {
                            Instance.OnClickMouseInvoke("multi_model_merge_start", percentage);
                            var sw = System.Diagnostics.Stopwatch.StartNew();
                            var svfDocumentTotal = new SvfDocument();
                            var listSvfDocumentSub = new List<SvfDocument>();
                            // Ensures only the first model's metadata is cloned into the merged
                            // document, so its units become the target units for every later
                            // model.
                            bool executedMetadata = false;
                            foreach (var modelItem in selectedModelList)
                            {
                                // The sub-model name falls back to ModelDataId when ModelDataName
                                // is null, and every '#' is removed, e.g. 'Floor#2' becomes
                                // 'Floor2'.
                                string mergeModelSubFolder = modelItem.ModelDataName ?? modelItem.ModelDataId;
                                if (mergeModelSubFolder.Contains("#"))
                                {
                                    mergeModelSubFolder = mergeModelSubFolder.Replace("#", "");
                                }

                                //-----------合并模型begin----代码摘自Revit确认发布------
                                var modelFile = modelItem.ReadLocal3dsvfFullUrl();
                                // A path ending in "zip" is loaded as a zipped package, anything
                                // else as a plain .svf file; the test is case-sensitive and does
                                // not require a dot.
                                var tornetixSvfDocument = modelFile.EndsWith("zip") ? SvfDocument.LoadFromZipFile(modelFile) : SvfDocument.LoadFromSvfFile(modelFile);
                                tornetixSvfDocument.Model.Name = mergeModelSubFolder;
                                if (!executedMetadata)
                                {
                                    svfDocumentTotal.Metadata = tornetixSvfDocument.Metadata.Clone(false);
                                    executedMetadata = true;
                                }

                                // The scale converts from this model's units into the merged units
                                // taken from the first model; the transform is built from this
                                // scale alone with default-constructed rotation and translation,
                                // and the model's root is imported under the merged model's
                                // children.
                                double scale = Obmevan.ForgeEngine.Types.Misc.Metadata.GetUnitScale(tornetixSvfDocument.Metadata.Units, svfDocumentTotal.Metadata.Units);
                                Transform m = new Transform();
                                m.SetUniformScaleRotationTranslation(Convert.ToSingle(scale), new QuaternionF(), new Vector3D());
                                svfDocumentTotal.Model.Children.ImportNode(tornetixSvfDocument.Model, m, true);
                                // The merged default camera comes from the first model, in list
                                // order, that has one; cameras of later models are ignored.
                                if (svfDocumentTotal.Metadata.DefaultCamera == null && tornetixSvfDocument.Metadata.DefaultCamera != null)
                                {
                                    svfDocumentTotal.Metadata.DefaultCamera = tornetixSvfDocument.Metadata.DefaultCamera.Clone();
                                }
                                // Each source document is reset and kept in listSvfDocumentSub,
                                // and all of them are disposed only after the merged document has
                                // been saved.
                                tornetixSvfDocument.Reset();
                                listSvfDocumentSub.Add(tornetixSvfDocument);

                                //拷贝离轴免插件文件
                                try
                                {
                                    // Copying side folders is best effort: a failure is logged
                                    // with its stack trace and the merge goes on with the next
                                    // model.
                                    string revitProject = modelItem.ReadLocalModelPath();
                                    List<DirectoryInfo> listF2D = FileAccessHelper.FindF2dFilePath(revitProject);
                                    foreach (DirectoryInfo dir in listF2D)
                                    {
                                        string OldFilepath = dir.FullName;
                                        // The target is StringUtil.Combine of the output folder
                                        // and the folder name, with '_' and the model id appended,
                                        // so same-named folders from different models get distinct
                                        // targets.
                                        string NewFilepath = StringUtil.Combine(svfFullName1, dir.Name, "/") + "_" + modelItem.ModelDataId;
                                        FileAccessHelper.CopyOldLabFilesToNewLab(OldFilepath, NewFilepath);
                                    }
                                    //拷贝其他文件到新生成公共文件夹
                                    CopyOldPathFilesToNewPath(revitProject, svfFullName1, modelItem.ModelDataId);
                                }
                                catch (Exception e)
                                {
                                    LogService.Log(e.StackTrace);
                                }


                                //-----------合并模型end----代码摘自Revit确认发布------

                                percentage += subPercentage;
                                Instance.OnClickMouseInvoke("multi_model_merge_doing", percentage);
                            }

                            // Saving must come before the database step, because GenerateModelsDb
                            // only runs when <folder>\3d.svf exists in this output folder.
                            svfDocumentTotal.SaveToFolder(svfFullName1, true);
                            svfDocumentTotal.Dispose();
                            percentage += modelDocPercentage;
                            Instance.OnClickMouseInvoke("multi_model_merge_doing", percentage);
                            foreach (var item in listSvfDocumentSub)
                            {
                                item.Dispose();
                            }
                            listSvfDocumentSub.Clear();

                            string mergeMsg = string.Format("Merge Success! (duration: {0})", sw.Elapsed);
                        }
                        catch (Exception ex)
                        {
                            LogService.Log(ex.StackTrace);
                        }
                    }

                    //检测model.sdb文件是否生成，失败则重试
                    bool checkDbOk = checkGenerateModelsDb(svfFullName1);
                    // A failed database step is logged with the folder path and the progress does
                    // not advance; the else branch below then marks LetNetError and reports
                    // failure without zipping or uploading.
                    if (!checkDbOk)
                    {
                        LogService.LogDay("model.sdb生成失败：" + svfFullName1);
                    }
                    else
                    {
                        percentage += dbCheckPercentage;
                        Instance.OnClickMouseInvoke("multi_model_merge_doing", percentage);
                    }


                    if (checkDbOk)
                    {
                        percentage += zipPercentage;
                        Instance.OnClickMouseInvoke("multi_model_merge_doing", percentage);

                        //压缩模型包
                        string svfZipFileName = svfFullName1 + ".zip";
                        // Any earlier package at the same path is deleted before the whole output
                        // folder is zipped into it.
                        FileAccessHelper.DeleteFile(svfZipFileName);
                        ZipUtil.ZipDirectory(svfFullName1, svfZipFileName);

                        //获取本地模型包信息
                        LocalModelInfoEntity localModelInfo = TransModelService.Instance.FetchLocalModelInfo(AppData.LocalModelFullPath, svfFullName1, svfZipFileName);
                        //开始上传模型
                        retVal = ModelTransUploadService.Instance.CreateLvmUploadTask(string.Empty, localModelInfo, ConstantDefine.ModelUploadType.模型新建, modelName, projectid, treeid, lvmid, AppData.MyInfo.id, AppData.MyInfo.lastname, "", "11", 2);
                        //生成成功
                        if (retVal.ReadIsOk())
                        {
                            // Reached only when the upload task reports ok; retVal now holds the
                            // upload service's result for the caller, and the id that
                            // FeachLvmidOrTreeid takes from retVal.data is opened in the browser
                            // before the success event.
                            percentage += fetchLocalModelPercentage;
                            //发起公有云网络
                            string theLvmidOrTreeid = FeachLvmidOrTreeid(retVal.data);
                            this.OpenUrl(theLvmidOrTreeid, projectid);
                            Instance.OnClickMouseInvoke("multi_model_merge_success", percentage);
                        }
                        else
                        {
                            // A failed upload keeps the upload service's result in retVal and
                            // raises the fail event at the current percentage.
                            Instance.OnClickMouseInvoke("multi_model_merge_fail", percentage);
                        }

                    }
                    else
                    {
                        retVal.LetNetError();
                        Instance.OnClickMouseInvoke("multi_model_merge_fail", percentage);
                    }
                }
            }
            else
            {
                retVal.Let103();
            }
            return retVal;
        }



        /// <summary>
        /// Finds the folders that FileAccessHelper.FindF2dFilePath returns under targetPath, moves
        /// each into the per-model subfolder targetPath\modelid, and copies the .gz files directly
        /// inside localmodelPath into that subfolder. The .gz copy runs inside the per-folder loop
        /// with overwrite on, so it repeats once per folder and does not run when no folder is
        /// found. Exceptions are rethrown to the caller, which in MergeModels logs them.
        /// </summary>
        public void CopyOldPathFilesToNewPath(string localmodelPath, string targetPath, string modelid)
        {
            List<DirectoryInfo> listF2D = FileAccessHelper.FindF2dFilePath(targetPath);
            foreach (DirectoryInfo dir in listF2D)
            {
                try
                {
                    string OldFilepath = dir.FullName;
                    string NewPath = targetPath + "\\" + modelid;
                    // The per-model folder is created on first need; later folders for the same id
                    // reuse it.
                    if (!Directory.Exists(NewPath))
                    {
                        Directory.CreateDirectory(NewPath);
                    }
                    string NewFilepath = NewPath + "\\" + dir;
                    DirectoryInfo dicNew = new DirectoryInfo(OldFilepath);
                    dicNew.MoveTo(NewFilepath);

                    // GetFiles is not recursive, so only .gz files at the top of the local model
                    // folder count; the extension comparison is exact, so '.GZ' files are skipped.
                    string[] files = Directory.GetFiles(localmodelPath);
                    if (files.Length > 0)
                    {
                        for (int j = 0; j < files.Length; j++)
                        {
                            if (Path.GetExtension(files[j]) == ".gz")
                            {
                                File.Copy(localmodelPath + "\\" + Path.GetFileName(files[j]), NewPath + "\\" + Path.GetFileName(files[j]), true);
                            }
                        }
                    }

                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// 发起公有网络
        /// </summary>
        public bool OpenUrl(string theLvmidOrTreeid, string projectid)
        {
            // Builds the login-verification URL from the current user's login id, password and id
            // plus the tree or model id and the project id, and returns whether BrowserHelper
            // opened it.
            string url = AppData.Get_BdipServerVerifyLoginUrl(AppData.MyInfo.loginid, AppData.MyInfo.password, AppData.MyInfo.id + "", theLvmidOrTreeid + "", projectid);
            bool ok = BrowserHelper.OpenBrowserUrl(url);
            return ok;
        }

        /// <summary>
        /// First tries to read data as an UploadTaskEntity and, if that yields null, treats data as
        /// a JSON token. In both forms the cloud API kind selects treeid and any other kind selects
        /// lvmid; an empty string is returned when data is neither form.
        /// </summary>
        public string FeachLvmidOrTreeid(object data)
        {
            string theLvmidOrTreeid = "";
            UploadTaskEntity uploadTaskEntity = JsonHelper.Deserialize<UploadTaskEntity>(data);
            if (uploadTaskEntity != null)
            {
                //发起公有网络
                if (AppData.IsApiKind2Cloud)
                {
                    theLvmidOrTreeid = uploadTaskEntity.treeid + "";
                }
                else
                {
                    theLvmidOrTreeid = uploadTaskEntity.lvmid + "";
                }
            }
            else
            {
                Newtonsoft.Json.Linq.JToken token = data as Newtonsoft.Json.Linq.JToken;
                if (token != null)
                {
                    //6、发起公有网络
                    if (AppData.IsApiKind2Cloud)
                    {
                        theLvmidOrTreeid = token["treeid"].ToString();
                    }
                    else
                    {
                        theLvmidOrTreeid = token["lvmid"].ToString();
                    }
                }
            }
            return theLvmidOrTreeid;
        }

        /// <summary>
        /// 检测并尝试次数生成db
        /// </summary>
        /// <param name="targetPath"></param>
        /// <param name="retry"></param>
        /// <returns></returns>
        private bool checkGenerateModelsDb(string targetPath, int retry = 10)
        {
            // Runs GenerateModelsDb up to retry times, 10 by default, and stops after the first
            // attempt whose exit code is 0; the result is true only if some attempt succeeded. A
            // missing 3d.svf or tool makes every attempt return -1, so all attempts run and false
            // is returned.
            bool checkDbOk = false;
            for (int i = 0; i < retry; i++)
            {
                // The success check sits at the top of the loop, so after a success the next
                // iteration exits before another tool run.
                if (checkDbOk) break;
                // Logs the zero-based attempt index before each run, the first one included.
                LogService.Log("model.sdb未生成成功，正在第" + i + "次重试");
                int dbIsOk = GenerateModelsDb(targetPath);
                if (dbIsOk == 0)
                {
                    checkDbOk = true;
                }
                else
                {
                    checkDbOk = false;
                }
            }
            return checkDbOk;
        }

        /// <summary>
        /// Runs the external property-database tool on &lt;folder&gt;\3d.svf, asking it to write
        /// model.sdb, and blocks until it exits; returns the tool's exit code, or -1 when the svf
        /// file or tool is missing or no process started.
        /// </summary>
        private int GenerateModelsDb(string filePath)
        {
            filePath += @"\3d.svf";
            if (!File.Exists(filePath))
                return -1;

            string toolFile = ZenlaVia.Core.Utils.SystemUtil.GetRevitCreatePropDbToolsPath();
            if (!File.Exists(toolFile))
                return -1;

            // A path containing spaces is wrapped in double quotes so the tool receives it as one
            // argument, e.g. C:\My Models\a\3d.svf becomes "C:\My Models\a\3d.svf".
            var argList = new[]
            {
                "--input",
                filePath.Contains(" ") ? ("\"" + filePath + "\"") : filePath,
                "--dbfilename",
                "model.sdb"
            };

            var startInfo = new System.Diagnostics.ProcessStartInfo(toolFile, string.Join(" ", argList))
            {
                CreateNoWindow = true,
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardInput = true,
                RedirectStandardOutput = true
            };

            var process = System.Diagnostics.Process.Start(startInfo);
            if (process == null)
                return -1;

            // Output and error are read asynchronously so both redirected pipes keep draining
            // while WaitForExit blocks.
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            process.WaitForExit();
            int exitCode = process.ExitCode;
            // Close comes after ExitCode has been read, because the exit code cannot be read from
            // a closed process object.
            process.Close();
            return exitCode;
        }

        /// <summary>
        /// 生成缩略图
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public int GenerateThumbnail(string filePath)
        {
            // Follows the same steps as GenerateModelsDb but with the thumbnail tool and only the
            // --input argument; returns the tool's exit code, or -1 when the svf file, tool or
            // process is missing.
            filePath += @"\3d.svf";
            if (!File.Exists(filePath))
                return -1;

            string toolFile = ZenlaVia.Core.Utils.SystemUtil.GetRevitCreateThumbnailToolsPath();
            if (!File.Exists(toolFile))
                return -1;

            var argList = new[]
            {
                "--input",
                filePath.Contains(" ") ? ("\"" + filePath + "\"") : filePath,
            };

            var startInfo = new System.Diagnostics.ProcessStartInfo(toolFile, string.Join(" ", argList))
            {
                CreateNoWindow = true,
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardInput = true,
                RedirectStandardOutput = true
            };

            var process = System.Diagnostics.Process.Start(startInfo);
            if (process == null)
                return -1;

            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            process.WaitForExit();
            int exitCode = process.ExitCode;
            process.Close();
            return exitCode;
        }

        /// <summary>
        /// 对比模型
        /// </summary>
        public ResultEntity DiffModels(string modelName, PropertyNodeItem diffBaseModel, PropertyNodeItem diffIncrementModel, ProjectInfoEntity selectedProjectInfo, string treeid, string lvmid = "")
        {
            ResultEntity retVal = new ResultEntity();
            // Both models and a non-empty treeid are required; otherwise the result is marked with
            // Let102 and returned at once.
            if (diffBaseModel == null || diffIncrementModel == null || string.IsNullOrEmpty(treeid))
            {
                retVal.Let102();
                return retVal;
            }

            string projectid = selectedProjectInfo == null ? string.Empty : selectedProjectInfo.id + "";

            if (CheckLicense())
            {
                using (BimApp.CreateSession())
                {
                    int percentage = 0;
                    // Progress weights: 30 after placing base leaves, 30 after increment leaves,
                    // 10 after saving, 10 after the database check, 10 before zipping and 10 after
                    // a successful upload, adding up to 100.
                    int singlePercentage = 30; //根据对比模型个数，方便逐步显示进度值

                    int leftModelInit = 10;
                    int zipPercentage = 10;
                    int dbCheckPercentage = 10;
                    int fetchLocalModelPercentage = 10;

                    try
                    {
                        // The static mesh-compare flag is on for the whole diff and is turned off
                        // both at the end of the try block and in the catch block, so it is off
                        // again whenever this method returns from this block.
                        Obmevan.ForgeAuthor.Svf.SvfDocument.EnabledAdvancedMeshCompare = true;
                        Instance.OnClickMouseInvoke("multi_model_diff_start", percentage);
                        var sw = System.Diagnostics.Stopwatch.StartNew();

                        //基础颜色材质
                        Material materialUnchanged = new Material { Color = Vector3D.FromColor(0xFFFFFF), Transparent = 0.95, Reflectivity = 0 };
                        //增量颜色材质
                        Material materialIncrement = new Material
                        {
                            Color = Vector3D.FromColor(Color.GreenYellow),
                        };
                        //删除颜色材质
                        Material materialRemoved = new Material
                        {
                            Color = Vector3D.FromColor(Color.Red),
                        };
                        //修改之前颜色材质
                        Material materialChangedBefore = new Material
                        {
                            Color = Vector3D.FromColor(Color.Orange),
                            Transparent = 0.5
                        };
                        //修改之后颜色材质
                        Material materialChangedAfter = new Material
                        {
                            Color = Vector3D.FromColor(Color.Aqua),
                        };


                        string filebase = diffBaseModel.ReadLocal3dsvfFullUrl();
                        string fileIncrement = diffIncrementModel.ReadLocal3dsvfFullUrl();


                        //生成路径参考全局路径规则
                        string diffFilePath1 = string.Empty;
                        PathEntity pathEntity = new PathEntity()
                        {
                            LocalBasePath = AppData.LocalModelFullPath,
                            ApiKind = AppData.ApiKind,
                            UserId = AppData.MyInfo.id + "",
                            SubPathYearMonth = DateUtil.CurrentYearMonth()
                        };
                        diffFilePath1 = pathEntity.GetFullSvfZipFilePathWithOutExt();
                        string diffFilePath2 = diffFilePath1;  //生成路径参考全局路径规则

                        //加载2个模型
                        var tornetixSvfbase = filebase.EndsWith("zip") ? SvfDocument.LoadFromZipFile(filebase) : SvfDocument.LoadFromSvfFile(filebase);
                        // Same loading rule as in MergeModels: a path ending in "zip" is read as a
                        // package, anything else as a plain .svf file.
                        var tornetixSvfincr = fileIncrement.EndsWith("zip") ? SvfDocument.LoadFromZipFile(fileIncrement) : SvfDocument.LoadFromSvfFile(fileIncrement);

                        //2个模型进行比较
                        var retComparedDics = CompareModel(tornetixSvfbase, tornetixSvfincr);

                        //初始化对比完之的文件
                        var tornetixSvfDocument = new Obmevan.ForgeAuthor.Svf.SvfDocument();
                        // The output document takes the base model's metadata and gets five
                        // top-level groups; each classified leaf is later rebuilt under one of
                        // them together with its ancestor path.
                        tornetixSvfDocument.Model.Name = "模型对比";
                        tornetixSvfDocument.Metadata = tornetixSvfbase.Metadata;
                        var bimNodeUnchanged = tornetixSvfDocument.Model.Children.CreateNode();
                        bimNodeUnchanged.Name = "未修改";
                        var bimNodeAdded = tornetixSvfDocument.Model.Children.CreateNode();
                        bimNodeAdded.Name = "新增";
                        var bimNodeRemoved = tornetixSvfDocument.Model.Children.CreateNode();
                        bimNodeRemoved.Name = "删除";
                        var bimNodeChangedBefore = tornetixSvfDocument.Model.Children.CreateNode();
                        bimNodeChangedBefore.Name = "修改前";
                        var bimNodeChangedAfter = tornetixSvfDocument.Model.Children.CreateNode();
                        bimNodeChangedAfter.Name = "修改后";

                        //对比完之后将底模独有构建插入相应的文件夹 ，并设置为指定颜色
                        if (tornetixSvfbase.Count() > 0)
                        {
                            foreach (var item in tornetixSvfbase)
                            {
                                // Only leaves with geometry and an ExternalId take part, the same
                                // filter CompareModel applies, so every id in the four sets
                                // belongs to such a leaf.
                                if (item.Children?.Count == 0 && item.Fragments?.Count > 0 && !string.IsNullOrEmpty(item.ExternalId))
                                {
                                    // Remove on the unchanged and removed sets means a base id
                                    // repeated on several leaves is imported only once. Changed
                                    // ids are only tested with Contains in this pass, because the
                                    // increment pass below still needs them to place the new
                                    // version and removes them there.
                                    if (retComparedDics.modelUnchangedIds.Remove(item.ExternalId))
                                    {
                                        //未修改
                                        ImportNodeWithPath(bimNodeUnchanged, item, tornetixSvfbase.Model, materialUnchanged);
                                    }
                                    else if (retComparedDics.modelRemovedIds.Remove(item.ExternalId))
                                    {
                                        //移除的
                                        ImportNodeWithPath(bimNodeRemoved, item, tornetixSvfbase.Model, materialRemoved);
                                    }
                                    else if (retComparedDics.modelChangedIds.Contains(item.ExternalId))
                                    {
                                        //修改前的
                                        var node = ImportNodeWithPath(bimNodeChangedBefore, item, tornetixSvfbase.Model, materialChangedBefore);
                                        // The old copy gets an '_Before' suffix so it does not
                                        // share its ExternalId with the new copy placed under the
                                        // changed-after group.
                                        node.ExternalId += "_Before";
                                    }
                                }
                            }
                        }
                        percentage += singlePercentage;
                        Instance.OnClickMouseInvoke("multi_model_diff_doing", percentage);

                        //对比完之后将增量独有及修改后的构建插入相应的文件夹 ，并设置为指定颜色
                        if (tornetixSvfincr.Count() > 0)
                        {
                            foreach (var item in tornetixSvfincr)
                            {
                                if (item.Children?.Count == 0 && item.Fragments?.Count > 0 && !string.IsNullOrEmpty(item.ExternalId))
                                {
                                    // Added and changed ids are removed once used, so an increment
                                    // id repeated on several leaves is imported only once.
                                    if (retComparedDics.modelAddedIds.Remove(item.ExternalId))
                                    {
                                        //新增的
                                        ImportNodeWithPath(bimNodeAdded, item, tornetixSvfincr.Model, materialIncrement);
                                    }
                                    else if (retComparedDics.modelChangedIds.Remove(item.ExternalId))
                                    {
                                        //修改后的
                                        ImportNodeWithPath(bimNodeChangedAfter, item, tornetixSvfincr.Model, materialChangedAfter);
                                    }
                                }
                            }
                        }
                        percentage += singlePercentage;
                        Instance.OnClickMouseInvoke("multi_model_diff_doing", percentage);

                        //输出到对应的文件夹
                        tornetixSvfDocument.SaveToFolder(diffFilePath1, true);
                        // All three documents are disposed only after the output has been saved to
                        // diffFilePath1.
                        tornetixSvfDocument.Dispose();
                        tornetixSvfbase.Dispose();
                        tornetixSvfincr.Dispose();


                        percentage += leftModelInit;
                        Instance.OnClickMouseInvoke("multi_model_diff_doing", percentage);

                        //检测model.sdb文件是否生成
                        bool checkDbOk = checkGenerateModelsDb(diffFilePath1);
                        // As in MergeModels, a failed database step is logged, leaves the progress
                        // unchanged and leads to LetNetError without zipping or uploading.
                        if (!checkDbOk)
                        {
                            LogService.LogDay("model.sdb生成失败：" + diffFilePath1);
                        }
                        else
                        {
                            percentage += dbCheckPercentage;
                            Instance.OnClickMouseInvoke("multi_model_diff_doing", percentage);
                        }

                        if (checkDbOk)
                        {
                            percentage += zipPercentage;
                            Instance.OnClickMouseInvoke("multi_model_diff_doing", percentage);
                            //压缩成zip
                            string diffZipFilePath = diffFilePath2 + ".zip";
                            FileAccessHelper.DeleteFile(diffZipFilePath);
                            ZipUtil.ZipDirectory(diffFilePath1, diffZipFilePath);

                            //开始上传模型
                            LocalModelInfoEntity localDiffInfo = TransModelService.Instance.FetchLocalModelInfo(AppData.LocalModelFullPath, diffFilePath1, diffZipFilePath);

                            // The upload task result becomes retVal; on success its data is parsed
                            // for the id that OpenUrl opens in the browser.
                            retVal = ModelTransUploadService.Instance.CreateLvmUploadTask(string.Empty, localDiffInfo, ConstantDefine.ModelUploadType.模型新建, modelName, projectid, treeid, lvmid, AppData.MyInfo.id, AppData.MyInfo.lastname, "", "11", 1);
                            //生成成功
                            if (retVal.ReadIsOk())
                            {
                                percentage += fetchLocalModelPercentage;
                                //发起公有云网络
                                string theLvmidOrTreeid = FeachLvmidOrTreeid(retVal.data);
                                this.OpenUrl(theLvmidOrTreeid, projectid);
                                Instance.OnClickMouseInvoke("multi_model_diff_success", percentage);
                            }
                            else
                            {
                                Instance.OnClickMouseInvoke("multi_model_diff_fail", percentage);
                            }
                        }
                        else
                        {
                            retVal.LetNetError();
                            Instance.OnClickMouseInvoke("multi_model_diff_fail", percentage);
                        }

                        Obmevan.ForgeAuthor.Svf.SvfDocument.EnabledAdvancedMeshCompare = false;
                    }
                    catch (Exception ex)
                    {
                        // Any failure in loading, comparing, saving or uploading resets the
                        // compare flag, logs the stack trace and raises the fail event; retVal
                        // keeps whatever was assigned before the failure, a fresh ResultEntity if
                        // the upload had not run.
                        Obmevan.ForgeAuthor.Svf.SvfDocument.EnabledAdvancedMeshCompare = false;
                        LogService.Log(ex.StackTrace);
                        Instance.OnClickMouseInvoke("multi_model_diff_fail", percentage);
                    }
                }
            }
            else
            {
                retVal.Let103();
            }
            return retVal;
        }

        /// <summary>
        /// Classifies leaf nodes (no children, at least one fragment, non-empty ExternalId) of two
        /// documents by ExternalId. Base leaves are indexed first, a later duplicate id replacing
        /// an earlier entry. Each increment leaf found in the index is unchanged when
        /// Fragments.Equals reports equality and changed otherwise, and its entry is removed;
        /// increment leaves not found are added, and ids left in the index are removed. Example:
        /// base {A,B,C} and increment {A,B',D}, where B's fragments differ, give unchanged {A},
        /// changed {B}, added {D}, removed {C}.
        /// </summary>
        private (HashSet<string> modelUnchangedIds, HashSet<string> modelAddedIds, HashSet<string> modelRemovedIds, HashSet<string> modelChangedIds) CompareModel(SvfDocument svfbase, SvfDocument svfincr)
        {
            //索引基础模型
            Dictionary<string, SvfNode> dics = new Dictionary<string, SvfNode>();
            foreach (var itemBase in svfbase)
            {
                if (itemBase.Children?.Count == 0 && itemBase.Fragments?.Count > 0 && !string.IsNullOrEmpty(itemBase.ExternalId))
                {
                    dics[itemBase.ExternalId] = itemBase;
                }
            }

            var modelAddedIds = new HashSet<string>();
            var modelUnchangedIds = new HashSet<string>();
            var modelRemovedIds = new HashSet<string>();
            var modelChangedIds = new HashSet<string>();

            //将增量模型里不一样的给标注出来
            foreach (var itemIncr in svfincr)
            {
                if (itemIncr.Children?.Count == 0 && itemIncr.Fragments?.Count > 0 && !string.IsNullOrEmpty(itemIncr.ExternalId))
                {
                    if (dics.TryGetValue(itemIncr.ExternalId, out SvfNode itemBaseFind))
                    {
                        if (itemBaseFind.Fragments.Equals(itemIncr.Fragments))
                        {
                            modelUnchangedIds.Add(itemIncr.ExternalId);
                        }
                        else
                        {
                            modelChangedIds.Add(itemIncr.ExternalId);
                        }
                        // Removing the matched entry means an increment id seen twice is matched
                        // only the first time; the second occurrence is counted as added.
                        dics.Remove(itemIncr.ExternalId);
                    }
                    else
                    {
                        modelAddedIds.Add(itemIncr.ExternalId);
                    }
                }
            }

            //删除的值
            foreach (var item in dics.Keys)
            {
                modelRemovedIds.Add(item);
            }

            dics.Clear();

            return (modelUnchangedIds, modelAddedIds, modelRemovedIds, modelChangedIds);
        }

        /// <summary>
        /// 插入指定对象
        /// </summary>
        /// <param name="targetNodeRoot"></param>
        /// <param name="sourceNode"></param>
        /// <param name="sourceNodeRoot"></param>
        /// <param name="material"></param>
        /// <returns></returns>
        private SvfNode ImportNodeWithPath(SvfNode targetNodeRoot, SvfNode sourceNode, SvfNode sourceNodeRoot, Material material)
        {
            // Recurses up sourceNode's parents until one equals sourceNodeRoot, so sourceNodeRoot
            // must be an ancestor of sourceNode; the ancestor chain is rebuilt under
            // targetNodeRoot from the top down before the node itself is placed.
            SvfNode parent = sourceNode.Parent == sourceNodeRoot ? targetNodeRoot : ImportNodeWithPath(targetNodeRoot, sourceNode.Parent, sourceNodeRoot, material);
            // Path nodes are shared by name; a leaf is always imported, even beside one of the same name.
            var node = sourceNode.Children?.Count > 0 ? parent.Children.FirstOrDefault(x => x.Name == sourceNode.Name) : null;
            if (node == null)
            {
                // A newly imported node gets the group material on each of its fragments, while
                // reused path nodes are left unchanged. Example: two leaves named L under Level1 >
                // Walls imported into one group create Level1 and Walls once and two L nodes.
                node = parent.Children.ImportNode(sourceNode, null, false);
                foreach (var fragment in node.Fragments)
                {
                    fragment.Material = material;
                }
            }
            return node;
        }

        /// <summary>
        /// 检测是否授权
        /// </summary>
        /// <returns></returns>
        private bool CheckLicense()
        {
            // Reads license info with false as the argument; a null or non-activated license shows
            // an error box, whose button choice is not read, and returns false, after which
            // callers mark their result with Let103.
            LicenseInfo lic = BimApp.GetLicenseInfo(false);
            if (lic == null || !lic.IsActivated)
            {
                MessageBox.Show("未授权，请联系客服!", "授权", MessageBoxButton.YesNo, MessageBoxImage.Error);
                return false;
            }
            else
                return true;
        }
    }
}
