/*
 * Holds the drawing-level units and named-view list, and can sync them to a section or reset them.
 */
using Obmevan.ForgeEngine.Dwf.Types.F2d.DrawingInfos;

namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
    public interface IDrawingInfo
    {
        void Sync(ISection file);

        void Reset();

        IUnits Units { get; set; }

        INamedViewList NamedViewList { get; set; }
    }
}
