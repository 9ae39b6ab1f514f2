/*
 * Line-join line-style option holding a JoinStyle Value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.LineStyleOptions
{
    public interface ILineStyleOptionLineJoin : IOptions<JoinStyle>
    {
        bool Equals(ILineStyleOptionLineJoin other);
    }
}
