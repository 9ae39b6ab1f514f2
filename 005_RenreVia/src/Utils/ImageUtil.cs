/*
 * Turns images into byte arrays and builds WPF bitmaps and image brushes from relative paths. A
 * path resolves either under the working directory or as a pack resource of the application, and
 * load failures come back as null instead of exceptions.
 */
using System;
using System.IO;
using System.Windows.Media.Imaging;
using System.Windows.Media;
using System.Windows;

namespace RenreVia.Utils
{
    public class ImageUtil
    {
        /// <summary>
        /// 图片转换为byte[]
        /// </summary>
        /// <param name="bmp"></param>
        /// <returns></returns>
        public static byte[] BitmapImageToByteArray(BitmapImage bmp)
        {
            byte[] data = null;
            try
            {
                // Only a bitmap built from a stream has a StreamSource. One loaded by Uri, as
                // GetBitmapImage does, leaves it null, and the method then returns null.
                Stream streamObj = bmp.StreamSource;
                if (streamObj != null && streamObj.Length > 0)
                {
                    // Rewinds first, because decoding may have left the position at the end of the
                    // stream.
                    streamObj.Position = 0;
                    using (BinaryReader br = new BinaryReader(streamObj))
                    {
                        data = br.ReadBytes((int)streamObj.Length);
                    }
                }
            }
            catch
            {
            }
            return data;
        }

        public static byte[] BitmapImageToByteArray(string filePath)
        {
            byte[] imgbytes = null;
            // A missing file yields null rather than an exception.
            if (File.Exists(filePath))
                imgbytes = File.ReadAllBytes(filePath);
            return imgbytes;
        }

        /// <summary>
        /// 根据绝对路径获取图片
        /// </summary>
        /// <param name="imgPath">image.png</param>
        /// <param name="absoluteUri">是否是绝对路径</param>
        /// <returns></returns>
        public static BitmapImage GetBitmapImage(string imgPath, bool absoluteUri)
        {
            try
            {
                if (!imgPath.StartsWith("/"))
                {
                    imgPath = "/" + imgPath;
                }
                if (absoluteUri)
                {
                    var newAbsUri = Environment.CurrentDirectory + (imgPath);
                    return new BitmapImage(new Uri(newAbsUri, UriKind.Absolute));
                }
                return new BitmapImage(new Uri("Pack://application:,,," + imgPath, UriKind.Absolute));
            }
            catch
            {
                // A null path, which fails at StartsWith, or a failed load ends here.
                return null;
            }
        }

        public static ImageBrush GetImageBrush(string imgPath)
        {
            BitmapImage bmp = GetBitmapImage(imgPath, false);
            // File.Exists checks the unprefixed path relative to the working directory, while the
            // bitmap was looked up among pack resources. A brush is returned if either succeeds,
            // with a null ImageSource when only the file check passed.
            if (File.Exists(imgPath) || bmp != null)
            {
                ImageBrush ibref = new ImageBrush();
                ibref.ImageSource = bmp;
                return ibref;
            }
            return null;
        }
    }
}
