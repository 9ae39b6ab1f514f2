/*
 * Serializable units definition that pairs a name with a transform matrix, compared by a typed
 * Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.DrawingInfos
{
    public interface IUnits : IObject
    {
        string Name { get; set; }
        IMatrix Transform { get; set; }
        bool Equals(IUnits other);
    }
}
