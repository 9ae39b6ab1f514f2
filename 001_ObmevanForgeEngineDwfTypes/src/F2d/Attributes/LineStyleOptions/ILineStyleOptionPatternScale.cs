/*
 * Pattern-scale line-style option holding a double Value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.LineStyleOptions
{
    public interface ILineStyleOptionPatternScale : IOptions<double>
    {
        bool Equals(ILineStyleOptionPatternScale other);
    }
}
