/*
 * A named, categorized property that holds its value as a string, tagged with a PropertyDataType
 * and units.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public interface IProperty
    {
        string Name { get; set; }
        string Value { get; set; }
        string Category { get; set; }
        PropertyDataType DataType { get; set; }
        string Units { get; set; }
    }
}
