// Stand-in for the maker's DWG engine (Obmevan.ForgeEngine.Dwg), which can't be had here: no drawing is read or
// rendered. ExportToSvf writes into TargetPath what the callers find there: the drawing under its own name, a
// manifest (export.json) with the features asked for, then runs the add-in tools on the output.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Obmevan.ForgeEngine.Common.Formats.Svf.Dwg;

namespace Obmevan.ForgeEngine.Dwg
{
    public static class Exporter
    {
        public static void ExportToSvf(ExportConfig config, Action<double> progress = null, CancellationToken cancellationToken = default(CancellationToken))
        {
            if (config == null || string.IsNullOrEmpty(config.InputFilePath) || string.IsNullOrEmpty(config.TargetPath))
                throw new ArgumentException("InputFilePath and TargetPath are required");
            if (!File.Exists(config.InputFilePath))
                throw new FileNotFoundException("Drawing not found", config.InputFilePath);
            Action<string> trace = config.Trace ?? (s => { });

            trace("Export " + config.InputFilePath + " -> " + config.TargetPath);
            progress?.Invoke(0);
            Directory.CreateDirectory(config.TargetPath);
            File.Copy(config.InputFilePath, Path.Combine(config.TargetPath, Path.GetFileName(config.InputFilePath)), true);
            var features = config.Features.Where(x => x.Value).Select(x => "\"" + x.Key + "\"");
            File.WriteAllText(Path.Combine(config.TargetPath, "export.json"),
                "{\"input\":\"" + Path.GetFileName(config.InputFilePath) + "\",\"features\":[" + string.Join(",", features) + "]}");
            progress?.Invoke(50);

            bool has2D = config.Features.TryGetValue(FeatureType.export2D, out bool v2d) && v2d;
            foreach (var addin in config.Addins)
            {
                cancellationToken.ThrowIfCancellationRequested();
                if (addin.OnlyFor2D && !has2D)
                    continue;
                trace("Run " + addin.Feature + ": " + addin.Path);
                using (var process = Process.Start(new ProcessStartInfo(addin.Path, string.Join(" ", addin.Arguments.Select(a => a.Contains(" ") ? "\"" + a + "\"" : a))) { UseShellExecute = false, CreateNoWindow = true }))
                {
                    process.WaitForExit();
                    trace(addin.Feature + " exit " + process.ExitCode);
                }
            }
            progress?.Invoke(100);
        }
    }
}
