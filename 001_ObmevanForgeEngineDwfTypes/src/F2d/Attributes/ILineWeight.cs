/*
 * Line-weight attribute exposing a read-only int Value, with typed equality.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface ILineWeight : IAttribute
    {
        bool Equals(ILineWeight other);
        int Value { get; }
    }
}
