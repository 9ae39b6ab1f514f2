/*
 * Checks start-up loading of stored configuration and the argument checks of the model services.
 * The first test writes a configuration index, an item and a proxy setting under a temporary
 * application path, then clears AppData.BdipCode. It runs Step1_Init, so every asserted AppData
 * value must have come from those stored files.
 */
using System.Collections.Generic;
using Xunit;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Libs.BimDwg.Config;
using ZenlaVia.Core.Model.Conf;
using ZenlaVia.Core.Model.ModelTree;
using ZenlaVia.Core.Service;
using ZenlaVia.Core.Utils;

namespace ZenlaVia.Core.Tests
{
    public class StartTests
    {
        [Fact]
        public void Step1_Init_loads_the_stored_configuration_into_AppData()
        {
            using (var dir = new TempFolder())
            {
                // Pointing ApplicationPath at the temp folder keeps the stored files out of the
                // real program folder, and the folder is deleted afterwards.
                WpfApplicationHelper.ApplicationPath = dir.Path;
                var item = new ConfigurationItemEntity
                {
                    ApiKind = "2", BdipCode = "Sylalix", BdipName = "Sylalix", BdipCloudServerUrl = "http://127.0.0.1:8765",
                    BdipModelServerUrl = "http://127.0.0.1:8765/filebim/", LocalModelFullPath = "/srv/renrevia/models", AppVer1 = 1, AppVer2 = 4
                };
                var index = new ConfigurationEntity();
                index.AppendOrUpdateItem(item);
                Assert.True(ConfigurationService.Instance.StoreConfigurationIndex(index));
                Assert.True(ConfigurationService.Instance.StoreConfigurationItem("Sylalix", item));
                ConfigurationService.Instance.StoreProxySet(new ProxySetEntity { Kind = "2" });
                AppData.BdipCode = null;

                WpfApplicationHelper.Step1_Init(null);

                Assert.Equal("Sylalix", AppData.BdipCode);
                Assert.True(AppData.IsApiKind2Cloud);
                Assert.Equal("http://127.0.0.1:8765", AppData.BdipCloudServerUrl);
                Assert.Equal("/srv/renrevia/models", AppData.LocalModelFullPath);
                Assert.Equal(4, AppData.AppVer2);
                Assert.Equal("2", AppData.ProxySetInfo.Kind);

                // Passing the changed item straight to InitByConfigurationItem must replace the
                // model path loaded a moment earlier.
                item.LocalModelFullPath = @"D:\RenreVia\models";
                AppData.InitByConfigurationItem(item);
                Assert.Equal(@"D:\RenreVia\models", AppData.LocalModelFullPath);
            }
        }

        [Fact]
        public void Merge_diff_dwg_and_extract_refuse_missing_input_before_the_licence()
        {
            // The test sets up no licence and gives each call a null or empty argument, so each
            // must return code 102 from its own input check.
            Assert.Equal("102", MultiModelService.Instance.MergeModels("m", new List<PropertyNodeItem> { new PropertyNodeItem() }, null, "1").code);
            Assert.Equal("102", MultiModelService.Instance.DiffModels("m", null, new PropertyNodeItem(), null, "1").code);
            Assert.Equal("102", DwgModelService.Instance.DwgModels(new AppConfig(), null, "1").code);
            Assert.Equal("102", ExtractModelService.Instance.Extract("a.zip", "m", new List<int>(), "p", "t").code);
        }
    }
}
