/*
 * Builds absolute paths to the plug-in's image assets under an Assets\img folder in the
 * application base directory. The base folder is resolved once and cached. Each icon property
 * joins a fixed file name onto it on every read, without checking that the file exists.
 */
using System.IO;
using RenreVia.BimEngine.Navisworks.Utility;

namespace RenreVia.BimEngine.Navisworks.Constant
{
    public static class ImageDefine
    {
        /// <summary>
        /// Null until ImageBasePath is first read.
        /// </summary>
        private static string imageBasePath = null;

        public static string ImageBasePath
        {
            // The null-coalescing assignment computes the path only once; later changes to
            // AppHelper.AppBasePath do not affect the cached value.
            get { return imageBasePath ?? (imageBasePath = Path.Combine(AppHelper.AppBasePath, "Assets", "img")); }
        }


        /// <summary>
        /// With base directory D this returns D\Assets\img\logo.ico.
        /// </summary>
        public static string LogoIcon
        {
            get { return Path.Combine(ImageBasePath, "logo.ico"); }
        }

        /// <summary>
        /// 定制版logo
        /// </summary>
        public static string HKLogoIcon
        {
            get { return Path.Combine(ImageBasePath, "hk_logo.ico"); }
        }

        public static string Logopng
        {
            get { return Path.Combine(ImageBasePath, "logopng.png"); }
        }

        public static string AboutIcon
        {
            get { return Path.Combine(ImageBasePath, "about.png"); }
        }

        public static string BbsIcon
        {
            get { return Path.Combine(ImageBasePath, "bbs2.png"); }
        }

        public static string HomeIcon
        {
            get { return Path.Combine(ImageBasePath, "home.png"); }
        }

        public static string QqIcon
        {
            get { return Path.Combine(ImageBasePath, "qq.png"); }
        }

        public static string LicenseIcon
        {
            get { return Path.Combine(ImageBasePath, "license.png"); }
        }

        public static string UpdateIcon
        {
            get { return Path.Combine(ImageBasePath, "update.png"); }
        }

        public static string VideoIcon
        {
            get { return Path.Combine(ImageBasePath, "video.png"); }
        }

        public static string PlatformIcon
        {
            get { return Path.Combine(ImageBasePath, "platform.png"); }
        }
    }

}
