/*
 * URL attribute holding a settable list of URL items, with Clear and Add to edit the list in
 * place.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Core;
using Obmevan.ForgeEngine.Dwf.Types.F2d.Misc;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Attributes
{
    public interface IUrl : IAttribute
    {
        bool Equals(IUrl other);
        IList<IUrlItem> Urls { get; set; }
        void Clear();
        void Add(IUrlItem url);
    }
}
