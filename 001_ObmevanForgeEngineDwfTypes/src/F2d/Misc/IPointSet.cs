namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    /// <summary>
    /// The point list a polygon or polyline is built from.
    /// </summary>
    public interface IPointSet : IPointSetData
    {
    }
}
