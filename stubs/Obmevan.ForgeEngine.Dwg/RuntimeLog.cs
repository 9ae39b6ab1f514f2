// Stand-in for the maker's DWG engine (Obmevan.ForgeEngine.Dwg), which can't be had here:
// the log of one export run, kept in memory and echoed to the trace listeners.
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Obmevan.ForgeEngine.Dwg
{
    public class RuntimeLog : IDisposable
    {
        public List<string> Lines { get; } = new List<string>();

        public void Log(string message)
        {
            Lines.Add(message);
            Trace.WriteLine(message, "ForgeEngine.Dwg");
        }

        public void Dispose()
        {
            Trace.Flush();
        }
    }
}
