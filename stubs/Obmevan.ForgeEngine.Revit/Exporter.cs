// Stand-in for the maker's Revit exporter (Obmevan.ForgeEngine.Revit), which can't be had here.
// It converts nothing: it packs one small .svf text file naming the document, the view, the elements and the
// features asked for into the svfzip at TargetPath.
using Autodesk.Revit.DB;
using Obmevan.ForgeEngine.Common.Formats.Svf.Revit;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;

namespace Obmevan.ForgeEngine.Revit
{
    public class ExportConfig
    {
        public string TargetPath { get; set; }

        public List<FeatureType> Features { get; set; } = new List<FeatureType>();
    }

    public static class Exporter
    {
        public static void ExportToSvf(ExportConfig config, Document document, View view, ICollection<ElementId> elementIds, Action<double> progress)
        {
            if (config == null || string.IsNullOrEmpty(config.TargetPath)) throw new ArgumentException("No target.");
            if (view == null) throw new InvalidOperationException("No view.");
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(config.TargetPath)));
            using (var zip = ZipFile.Open(config.TargetPath, ZipArchiveMode.Create))
            using (var w = new StreamWriter(zip.CreateEntry((view.Name ?? "view") + ".svf").Open()))
            {
                w.WriteLine("source=" + document?.PathName);
                w.WriteLine("view=" + view.Name);
                if (config.Features.Contains(FeatureType.OnlySelected))
                    w.WriteLine("elements=" + string.Join(",", (elementIds ?? new ElementId[0]).Select(x => x.IntegerValue)));
                w.WriteLine("features=" + string.Join(",", config.Features));
            }
            progress?.Invoke(100);
        }
    }
}
