/*
 * Adapt-patterns line-style option holding a bool Value, compared by a typed Equals overload.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes.LineStyleOptions
{
    public interface ILineStyleOptionAdaptPatterns : IOptions<bool>
    {
        bool Equals(ILineStyleOptionAdaptPatterns other);
    }
}
