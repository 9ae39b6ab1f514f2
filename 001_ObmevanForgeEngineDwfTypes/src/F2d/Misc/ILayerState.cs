/*
 * Named layer state listing the names of its visible layers.
 */
using System.Collections.Generic;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface ILayerState
    {
        string Name { get; }
        IList<string> VisibleLayers { get; }
    }
}
