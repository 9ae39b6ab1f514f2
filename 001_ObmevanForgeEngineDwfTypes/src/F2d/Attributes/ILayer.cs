/*
 * Layer attribute exposing a read-only layer name and number, with typed equality.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface ILayer : IAttribute
    {
        bool Equals(ILayer other);
        string LayerName { get; }
        int LayerNum { get; }
    }
}
