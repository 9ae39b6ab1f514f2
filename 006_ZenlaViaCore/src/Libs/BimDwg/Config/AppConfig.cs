/*
 * Root of the DWG conversion settings; the constructor fills Local so a default config has a
 * non-null Local.
 */
namespace ZenlaVia.Core.Libs.BimDwg.Config
{
    /// <summary>
    /// DWG转换的设置
    /// </summary>
    [System.Serializable]
    public class AppConfig
    {
        public AppLocalConfig Local { get; set; }

        public AppConfig()
        {
            Local = new AppLocalConfig();
        }
    }
}
