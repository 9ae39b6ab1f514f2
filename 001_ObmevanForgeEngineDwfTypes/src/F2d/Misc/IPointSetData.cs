/*
 * Point-set data exposing its points as a get-only list.
 */
using System.Collections.Generic;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IPointSetData
    {
        IList<ILogicalPoint> Points { get; }
    }
}
