/*
 * Pairs an integer index with an address and a friendly display name.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IUrlItem
    {
        int Index { get; set; }
        string Address { get; set; }
        string FriendlyName { get; set; }
    }
}
