namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Core
{
    /// <summary>
    /// Anything drawn into a section; the sibling of IAttribute.
    /// </summary>
    public interface IDrawable : IObject
    {
    }
}
