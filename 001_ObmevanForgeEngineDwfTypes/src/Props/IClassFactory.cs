/*
 * Creates entity info objects and typed entity properties, one method per EntityPropType member.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.Props
{
    public interface IClassFactory
    {
        IEntityInfo CreateEntityInfo();

        IEntityProp CreateEntityPropBoolean(string catgegory, string name, bool value);

        /// <summary>
        /// The optional unit defaults to null; only the integer and double creators accept one
        /// here.
        /// </summary>
        IEntityProp CreateEntityPropInteger(string catgegory, string name, int value, string unit = null);

        IEntityProp CreateEntityPropDouble(string catgegory, string name, double value, string unit = null);

        IEntityProp CreateEntityPropRef(string catgegory, string name, int value);

        IEntityProp CreateEntityPropString(string catgegory, string name, string value);
    }
}
