// Stand-in for the maker's Navisworks exporter (Obmevan.ForgeEngine.Navisworks), which can't be had here.
// It converts nothing: it packs, for each model of the active Navisworks document, a small .svf text file naming the
// model and the features asked for, into the svfzip at TargetPath (or OutputStream), then runs the add-in tools.
using Autodesk.Navisworks.Api;
using Obmevan.ForgeEngine.Common.Formats.Svf.Navisworks;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading;

namespace Obmevan.ForgeEngine.Navisworks
{
    public class ExportConfig
    {
        public ExportConfig()
        {
            Features = new List<FeatureType>();
            Addins = new List<ExportPlugin>();
        }

        public string TargetPath { get; set; }

        public ExportType ExportType { get; set; }

        /// <summary>
        /// Written instead of TargetPath when set.
        /// </summary>
        public Stream OutputStream { get; set; }

        public List<FeatureType> Features { get; set; }

        public Action<string> Trace { get; set; }

        /// <summary>
        /// Tools run on the finished package.
        /// </summary>
        public List<ExportPlugin> Addins { get; set; }
    }

    /// <summary>
    /// An outside tool run on the package for one feature.
    /// </summary>
    public class ExportPlugin
    {
        public ExportPlugin(FeatureType feature, string exePath, string[] args)
        {
            Feature = feature;
            ExePath = exePath;
            Args = args ?? new string[0];
        }

        public FeatureType Feature { get; }

        public string ExePath { get; }

        public string[] Args { get; }
    }

    /// <summary>
    /// Collects the exporter's trace lines and writes them to a log file in the temp folder when disposed.
    /// </summary>
    public class RuntimeLog : IDisposable
    {
        private readonly List<string> lines = new List<string>();

        public string FilePath { get; set; } = Path.Combine(Path.GetTempPath(), "Obmevan.ForgeEngine.Navisworks.log");

        public void Log(string message)
        {
            lines.Add(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss ") + message);
        }

        public void Dispose()
        {
            try { File.AppendAllLines(FilePath, lines); } catch (IOException) { }
            lines.Clear();
        }
    }

    public static class Exporter
    {
        public static void ExportToSvf(ExportConfig config, Action<double> progress, CancellationToken cancellationToken)
        {
            if (config == null) throw new ArgumentNullException(nameof(config));
            DocumentModels models = Application.ActiveDocument.Models;
            if (models.Count == 0) throw new InvalidOperationException("No model is open.");
            if (config.OutputStream == null && string.IsNullOrEmpty(config.TargetPath)) throw new ArgumentException("No target.");

            Stream stream = config.OutputStream ?? File.Create(config.TargetPath);
            try
            {
                using (var zip = new ZipArchive(stream, ZipArchiveMode.Create, config.OutputStream != null))
                {
                    for (int i = 0; i < models.Count; i++)
                    {
                        if (cancellationToken.IsCancellationRequested) return;
                        Model model = models[i];
                        string source = model.SourceFileName ?? model.FileName ?? "model";
                        string name = Path.GetFileNameWithoutExtension(source.Replace('\\', '/').Split('/').Last());
                        config.Trace?.Invoke("export " + source);
                        using (var w = new StreamWriter(zip.CreateEntry((i == 0 ? "" : i + "/") + name + ".svf").Open()))
                        {
                            w.WriteLine("source=" + source);
                            w.WriteLine("file=" + model.FileName);
                            w.WriteLine("features=" + string.Join(",", config.Features));
                        }
                        progress?.Invoke(90.0 * (i + 1) / models.Count);
                    }
                }
            }
            finally
            {
                if (config.OutputStream == null) stream.Dispose();
            }

            foreach (ExportPlugin addin in config.Addins.Where(x => config.Features.Contains(x.Feature) && File.Exists(x.ExePath)))
            {
                if (cancellationToken.IsCancellationRequested) return;
                config.Trace?.Invoke("run " + addin.ExePath);
                using (Process p = Process.Start(new ProcessStartInfo(addin.ExePath, string.Join(" ", addin.Args.Select(a => a.Contains(' ') ? "\"" + a + "\"" : a))) { UseShellExecute = false, CreateNoWindow = true }))
                {
                    p.WaitForExit();
                }
            }
            progress?.Invoke(100);
        }
    }
}
