/*
 * Vertical text-alignment attribute holding a settable VAlign value, with typed equality.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface ITextVAlign : IAttribute
    {
        VAlign Value { get; set; }
        bool Equals(ITextVAlign other);
    }
}
