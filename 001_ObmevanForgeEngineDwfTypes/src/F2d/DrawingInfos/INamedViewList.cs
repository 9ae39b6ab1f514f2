using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.DrawingInfos
{
    /// <summary>
    /// The drawing's named views (DrawingInfoBits.NamedViewList).
    /// </summary>
    public interface INamedViewList : IObject, IList<INamedView>
    {
    }
}
