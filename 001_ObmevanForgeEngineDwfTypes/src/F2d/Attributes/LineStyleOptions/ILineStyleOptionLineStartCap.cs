/*
 * Line start-cap line-style option holding a CapStyle Value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.LineStyleOptions
{
    public interface ILineStyleOptionLineStartCap : IOptions<CapStyle>
    {
        bool Equals(ILineStyleOptionLineStartCap other);
    }
}
