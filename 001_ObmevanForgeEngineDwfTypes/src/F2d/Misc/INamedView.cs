/*
 * Serializable named view that pairs a name with a logical box, compared by a typed Equals
 * overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface INamedView : IObject
    {
        string Name { get; set; }
        ILogicalBox View { get; set; }
        bool Equals(INamedView other);
    }
}
