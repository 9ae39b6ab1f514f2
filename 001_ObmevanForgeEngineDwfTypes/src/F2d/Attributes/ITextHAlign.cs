/*
 * Horizontal text-alignment attribute holding a settable HAlign value, with typed equality.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface ITextHAlign : IAttribute
    {
        HAlign Value { get; set; }
        bool Equals(ITextHAlign other);
    }
}
