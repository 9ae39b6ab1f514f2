/*
 * Color attribute exposing a read-only IRGBA32 value, with a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IColor : IAttribute
    {
        bool Equals(IColor other);
        IRGBA32 Value { get; }
    }
}
