/*
 * Miter-angle line-style option holding a ushort Value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.LineStyleOptions
{
    public interface ILineStyleOptionMiterAngle : IOptions<ushort>
    {
        bool Equals(ILineStyleOptionMiterAngle other);
    }
}
