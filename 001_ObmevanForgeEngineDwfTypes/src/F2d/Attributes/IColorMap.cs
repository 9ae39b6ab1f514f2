/*
 * Color-map attribute holding a list of RGBA colors. It has Clear and a Set method that takes a
 * count alongside the list of colors.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IColorMap : IAttribute
    {
        bool Equals(IColorMap other);
        IList<IRGBA32> Value { get; }
        void Clear();
        void Set(int count, IList<IRGBA32> colors);
    }
}
