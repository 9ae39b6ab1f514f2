/*
 * Attribute exposing a read-only IEntityInfo node from the Props namespace, compared by a typed
 * Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.Props;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IObjectNode : IAttribute
    {
        bool Equals(IObjectNode other);
        IEntityInfo Node { get; }
    }
}
