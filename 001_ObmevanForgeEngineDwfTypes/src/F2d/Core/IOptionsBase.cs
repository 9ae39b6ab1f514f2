namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Core
{
    /// <summary>
    /// Non-generic form of IOptions&lt;T&gt;, for options that expose their values as separate properties.
    /// </summary>
    public interface IOptions
    {
    }
}
