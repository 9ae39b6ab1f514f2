/*
 * Generic option that adds a typed, settable Value to the non-generic IOptions.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d.Core
{
    public interface IOptions<T> : IOptions
    {
        T Value { get; set; }
    }
}
