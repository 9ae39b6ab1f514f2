namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Misc
{
    /// <summary>
    /// Ellipse drawn filled.
    /// </summary>
    public interface IFilledEllipse : IEllipse
    {
    }
}
