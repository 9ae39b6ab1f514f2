/*
 * A typed entity property: DataType selects which of the five Value properties applies, alongside
 * category, name and unit.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.Props
{
    public interface IEntityProp
    {
        string Category { get; set; }
        string Name { get; set; }
        string Unit { get; set; }

        EntityPropType DataType { get; set; }

        bool ValueBoolean { get; set; }

        int ValueInteger { get; set; }

        double ValueDouble { get; set; }

        int ValueRef { get; set; }

        string ValueString { get; set; }
    }
}
