/*
 * Value kinds for IEntityProp, numbered 0 to 4 like PropertyDataType.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.Props
{
    public enum EntityPropType
    {
        Boolean = 0,
        Integer = 1,
        Double = 2,
        Ref = 3,
        String = 4,
    }
}
