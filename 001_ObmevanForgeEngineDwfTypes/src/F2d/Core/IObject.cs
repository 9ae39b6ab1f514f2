/*
 * Base contract for anything that serializes itself into an ISection.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Core
{
    public interface IObject
    {
        void Serialize(ISection file);
    }
}
