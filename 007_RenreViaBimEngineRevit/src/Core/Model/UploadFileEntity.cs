using ZenlaVia.Core.Utils;
using System;

namespace RenreVia.BimEngine.Revit.Core.Model
{
    /// <summary>
    /// upload file info entity
    /// </summary>
    [Serializable]
    public class UploadFileEntity
    {
        /// <summary>
        /// source file full path
        /// </summary>
        public string SourceFileFullPath { get; set; }
        /// <summary>
        /// source file sub path
        /// </summary>
        public string SourceFileSubPath { get; set; }

        /// <summary>
        /// zip file full path
        /// </summary>
        public string ZipFileFullPath { get; set; }

        /// <summary>
        /// 获取SourceFileSubPath
        /// </summary>
        public string FeatchSourceFileSubPath(string basePath)
        {
            // With no base path or no full path there is nothing to strip, so the sub path equals
            // the full path, possibly null.
            if(string.IsNullOrEmpty(SourceFileFullPath) || string.IsNullOrEmpty(basePath))
            {
                SourceFileSubPath = SourceFileFullPath;
            }
            else
            {
                // Replace strips every occurrence of the base path, not only a leading one, before
                // the result is normalized.
                SourceFileSubPath = StringUtil.DealFilePath(SourceFileFullPath.Replace(basePath, string.Empty));
            }
            return SourceFileSubPath;
        }

        /// <summary>
        /// Model Sdb FullPath
        /// </summary>
        public string ModelSdbFullPath
        {
            get
            {
                // A forward slash is used whatever the platform, and a null or empty zip path
                // gives null rather than a bare file name.
                return string.IsNullOrEmpty(ZipFileFullPath) ? null : ZipFileFullPath + "/model.sdb";
            }
        }
    }
}
