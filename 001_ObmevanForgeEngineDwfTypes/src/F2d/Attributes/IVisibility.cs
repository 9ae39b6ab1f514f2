/*
 * Visibility attribute exposing a read-only bool Value, with typed equality.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IVisibility : IAttribute
    {
        bool Equals(IVisibility other);
        bool Value { get; }
    }
}
