// Stand-in for the maker's engine (Obmevan.ForgeEngine.Types), which can't be had here: a model's units and default camera.
using System;
using System.Collections.Generic;

namespace Obmevan.ForgeEngine.Types.Misc
{
    public class Metadata
    {
        private static readonly Dictionary<string, double> Meters = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase)
        {
            { "m", 1 }, { "meter", 1 }, { "dm", 0.1 }, { "cm", 0.01 }, { "mm", 0.001 },
            { "ft", 0.3048 }, { "foot", 0.3048 }, { "in", 0.0254 }, { "inch", 0.0254 }
        };

        /// <summary>Length unit of the model, e.g. "m", "mm", "ft".</summary>
        public string Units { get; set; } = "m";

        public Camera DefaultCamera { get; set; }

        public Metadata Clone(bool withCamera)
        {
            return new Metadata { Units = Units, DefaultCamera = withCamera ? DefaultCamera?.Clone() : null };
        }

        /// <summary>Factor that turns a length in <paramref name="from"/> units into <paramref name="to"/> units.</summary>
        public static double GetUnitScale(string from, string to)
        {
            double f, t;
            if (string.IsNullOrEmpty(from) || string.IsNullOrEmpty(to) || !Meters.TryGetValue(from, out f) || !Meters.TryGetValue(to, out t))
                return 1;
            return f / t;
        }
    }
}
