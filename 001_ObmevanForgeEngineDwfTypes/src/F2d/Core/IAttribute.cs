/*
 * Attribute contract: a serializable object that reports its RenditionBits kind and syncs against
 * a section.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Core
{
    public interface IAttribute : IObject
    {
        RenditionBits RenditionId { get; }
        void Sync(ISection file);
    }
}
