/*
 * Thumbnail host supplying width, height and temporary file paths, accepting a file per layout
 * name and looking it up again.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.Thumbnails
{
    public interface IContext
    {
        int Width { get; }
        int Height { get; }

        string GetTempFilePath();

        void OnThumbnail(string layoutName, string filePath);

        bool TryGetThumbnailFilePath(string layoutName, out string filePath);
    }
}
