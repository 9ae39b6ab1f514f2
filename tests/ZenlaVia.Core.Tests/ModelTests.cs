/*
 * Unit tests for the core's model classes, each building entities in memory and checking one
 * derived result. They cover PathEntity's storage paths, the converter command line built by
 * ModelTransEntity, the choice of update items to download or install, and the download progress
 * label.
 */
using System.Collections.Generic;
using System.IO;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.Down;
using ZenlaVia.Core.Model.ModelTrans;
using ZenlaVia.Core.Model.Paths;
using ZenlaVia.Core.Model.Update;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests
{
    public class ModelTests
    {
        [Fact]
        public void PathEntity_files_models_by_platform_user_and_month()
        {
            using (var dir = new TempFolder())
            {
                // The platform code is read from static AppData and becomes the first folder under
                // the base path.
                AppData.BdipCode = "Sylalix";
                var cloud = new PathEntity { LocalBasePath = dir.Path, ApiKind = "2", UserId = "6", SubPathYearMonth = "202412", FileNameGuid = "g" };
                var bdip = new PathEntity { LocalBasePath = dir.Path, ApiKind = "1", UserId = "6", SubPathYearMonth = "202412", FileNameGuid = "g" };

                // ApiKind 2 files a model by platform, user, model, month and a zip named by the
                // guid; ApiKind 1 files it by platform, month, model and a folder named user_guid,
                // and asking for that path creates the folder.
                Assert.Equal(Path.Combine(dir.Path, "Sylalix", "6", "model", "202412", "g.zip"), cloud.GetFullSvfZipFilePath());
                Assert.Equal(Path.Combine(dir.Path, "Sylalix", "202412", "model", "6_g"), bdip.GetFullSvfZipFilePathWithOutExt());
                Assert.True(Directory.Exists(bdip.GetFullSvfZipFilePathWithOutExt()));
            }
        }

        [Fact]
        public void ToCommand_builds_the_converter_command_line()
        {
            var entity = new ModelTransEntity
            {
                CommandRevitPath = "ForgeEngineRvtCLI.exe",
                InputFilePath = "C:/m/a.rvt",
                OutputFilePath = "C:/out/a",
                VisualStyle = new VisualStyleInfo { Key = "Realistic" },
                LevelofDetail = new ComboItemInfo(2, "2"),
                Features = new List<FeatureInfo>
                {
                    new FeatureInfo { Type = FeatureType.ExcludeLines, Selected = true },
                    new FeatureInfo { Type = FeatureType.ExportGrids, Selected = false },
                    new FeatureInfo { Type = FeatureType.GenerateModelsDb, Selected = true }
                },
                Allowupgrade = true
            };

            // Backslashes are replaced with the platform separator so the expected line matches on
            // any OS, since the input and output paths come out with that separator; the
            // unselected ExportGrids is left out, selected features are comma-joined, and the
            // spacing must match exactly.
            Assert.Equal(@"ForgeEngineRvtCLI.exe   --input C:\m\a.rvt  --output C:\out\a  --visualstyle Realistic  --levelofdetail 2 --features ExcludeLines,GenerateModelsDb --allowupgrade ".Replace('\\', System.IO.Path.DirectorySeparatorChar),
                entity.ToCommand(true));
            entity.InputFilePath = "a.ifc";
            // An .ifc input yields no command at all, where the .rvt input did.
            Assert.Null(entity.ToCommand(true));
        }

        [Fact]
        public void UpdateList_chooses_newer_items_to_download_and_downloaded_ones_to_install()
        {
            var list = new UpdateListEntity();
            list.UpdateList.Add(new UpdateItemEntity { Id = "old", Ver1 = 1, Ver2 = 3 });
            list.UpdateList.Add(new UpdateItemEntity { Id = "new", Ver1 = 1, Ver2 = 5 });
            list.UpdateList.Add(new UpdateItemEntity { Id = "got", Ver1 = 1, Ver2 = 6, DownState = ConstantDefine.DownloadState.下载成功 });
            list.UpdateList.Add(new UpdateItemEntity { Id = "done", Ver1 = 1, Ver2 = 6, DownState = ConstantDefine.DownloadState.下载成功, Install = ConstantDefine.InstallState.安装成功 });

            // At app version 1.4, old at 1.3 is not newer, new at 1.5 is, and got and done at 1.6
            // are already downloaded, so only new is to download; got is downloaded but not
            // installed while done is installed, so only got is to install.
            Assert.Equal(new[] { "new" }, list.FindNeedDownloadList(1, 4).ConvertAll(x => x.Id));
            Assert.Equal(new[] { "got" }, list.FindNeedInstallList(1, 4).ConvertAll(x => x.Id));
        }

        [Fact]
        public void Download_label_shows_percent_then_done()
        {
            var state = new ModelDownState { lvm = new LvmDto { id = 1 }, FileCount = 8, FileDownCount = 2 };
            // 2 of 8 files gives 2 / 8 = 25%; once all 8 are down the label switches to fixed
            // text, and an offline-loaded state gets its own text even with no lvm set.
            Assert.Equal("25%", LabelUtil.Get下载状态或进度(state));
            state.FileDownCount = 8;
            Assert.Equal("已全部下载", LabelUtil.Get下载状态或进度(state));
            Assert.Equal("已导入离线模型", LabelUtil.Get下载状态或进度(new ModelDownState { IsLoadedOffline = true }));
        }
    }
}
