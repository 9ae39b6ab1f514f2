/*
 * Value kinds for IProperty, numbered 0 to 4 in the same order as EntityPropType.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    public enum PropertyDataType
    {
        Boolean = 0,
        Integer = 1,
        Double = 2,
        Ref = 3,
        String = 4,
    }
}
