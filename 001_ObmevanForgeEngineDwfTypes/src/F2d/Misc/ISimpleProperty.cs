/*
 * A property reduced to name, string value and category, without data type or units.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface ISimpleProperty
    {
        string Name { get; set; }
        string Value { get; set; }
        string Category { get; set; }
    }
}
