// Stand-in for the maker's DWG engine (Obmevan.ForgeEngine.Dwg), which can't be had here:
// an outside tool the exporter runs on its output for one feature.
using Obmevan.ForgeEngine.Common.Formats.Svf.Dwg;

namespace Obmevan.ForgeEngine.Dwg
{
    public class ExportPlugin
    {
        public ExportPlugin(FeatureType feature, string path, string[] arguments)
        {
            Feature = feature;
            Path = path;
            Arguments = arguments;
        }

        public FeatureType Feature { get; }
        public string Path { get; }
        public string[] Arguments { get; }

        /// <summary>Run only when a 2D view is exported.</summary>
        public bool OnlyFor2D { get; set; }
    }
}
