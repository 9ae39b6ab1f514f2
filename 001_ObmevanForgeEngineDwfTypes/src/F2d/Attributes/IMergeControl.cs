/*
 * Merge-control attribute that adds only typed equality to IAttribute.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IMergeControl : IAttribute
    {
        bool Equals(IMergeControl other);
    }
}
