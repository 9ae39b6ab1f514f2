// Stand-in for the maker's DWG engine (Obmevan.ForgeEngine.Dwg), which can't be had here: what one DWG export reads.
using System;
using System.Collections.Generic;
using Obmevan.ForgeEngine.Common.Formats.Svf.Dwg;

namespace Obmevan.ForgeEngine.Dwg
{
    public class ExportConfig
    {
        public string InputFilePath { get; set; }
        public string TargetPath { get; set; }
        public Dictionary<FeatureType, bool> Features { get; set; } = new Dictionary<FeatureType, bool>();
        public Action<string> Trace { get; set; }
        public List<string> FontPath { get; set; } = new List<string>();
        public List<ExportPlugin> Addins { get; set; } = new List<ExportPlugin>();
    }
}
