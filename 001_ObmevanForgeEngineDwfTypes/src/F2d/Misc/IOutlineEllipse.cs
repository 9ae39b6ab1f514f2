namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    /// <summary>
    /// Ellipse drawn as its outline.
    /// </summary>
    public interface IOutlineEllipse : IEllipse
    {
    }
}
