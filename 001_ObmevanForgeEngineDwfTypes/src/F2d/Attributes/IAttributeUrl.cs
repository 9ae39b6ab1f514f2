/*
 * Attribute with typed equality and a Clear method, exposing no value.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IAttributeUrl : IAttribute
    {
        bool Equals(IAttributeUrl other);
        void Clear();
    }
}
