/*
 * Point-set data that adds a settable list of RGBA colors.
 */
using System.Collections.Generic;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IGouraudPointSetData : IPointSetData
    {
        IList<IRGBA32> Colors { get; set; }
    }
}
