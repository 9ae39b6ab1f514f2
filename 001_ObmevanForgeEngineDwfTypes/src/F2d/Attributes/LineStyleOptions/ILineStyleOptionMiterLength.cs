/*
 * Miter-length line-style option holding a ushort Value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.LineStyleOptions
{
    public interface ILineStyleOptionMiterLength : IOptions<ushort>
    {
        bool Equals(ILineStyleOptionMiterLength other);
    }
}
