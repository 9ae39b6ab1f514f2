/*
 * Builds the local and server paths used while a model file is converted, zipped and uploaded.
 * Every zip and source path is named from FileNameGuid, which is generated on first read and then
 * kept, so all paths from one instance agree. Set LocalBasePath, UserId, SubPathYearMonth and
 * OralSourceFile before calling them. ApiKind "2" (cloud) puts the user id as a folder ahead of
 * model or source; in the other mode the user id goes into the zip name instead. Many of the local
 * path methods also create folders through FileAccessHelper, so reading them touches the disk.
 */
using System;
using ZenlaVia.Core.Commons;
using ZenlaVia.Core.Utils;
using System.IO;

namespace ZenlaVia.Core.Model.Paths
{
    public class PathEntity
    {
        private string fileNameGuid = null;

        /// <summary>
        /// 监管平台 还是云端 转换
        /// </summary>
        public bool IsApiKind2Cloud
        {
            get
            {
                // Only the exact string "2" counts as cloud mode; null or any other value selects
                // the other layout.
                return this.ApiKind != null && "2" == this.ApiKind;
            }
        }

        /// <summary>
        /// 本地路径
        /// </summary>
        public string LocalBasePath { get; set; }

        public string ApiKind { get; set; }

        /// <summary>
        /// 用户ID /
        /// </summary>
        public string UserId { get; set; }

        /// <summary>
        /// /yyyyMM/
        /// </summary>
        public string SubPathYearMonth { get; set; }

        /// <summary>
        /// model/
        /// </summary>
        public string SubPathModel
        {
            get
            {
                return "model";
            }
        }

        /// <summary>
        /// source/
        /// </summary>
        public string SubPathSource
        {
            get
            {
                return "source";
            }
        }

        /// <summary>
        /// 原格式文件 权限管理
        /// 1.driver/yyyyMM/+原始文件类型+GUID.原始扩展名
        /// 2.driver/$BdipCode/UserId/source/yyyyMM/原始文件类型+GUID.原始扩展名
        /// </summary>
        public string OralSourceFile { get; set; }

        /// <summary>
        /// 一个目录下表示不同文件夹的唯一GUID值 由 原始文件类 + GUID + userID + 扩展名 组建 目录SVF压缩文件
        /// </summary>
        public string FileNameGuid
        {
            get
            {
                // A null or empty value, whether never set or set by a caller, triggers a new GUID
                // that is then kept. Assigning a value makes every later path reuse that name.
                if (string.IsNullOrEmpty(this.fileNameGuid))
                {
                    this.fileNameGuid = StringUtil.BuildGuid();
                }
                return this.fileNameGuid;
            }
            set
            {
                this.fileNameGuid = value;
            }
        }

        public string SourceFileNameGuid { get; set; }

        public string SourceFileNameExt { get; set; }


        /// <summary>
        /// HTTP Url
        /// </summary>
        public string HttpUrl { get; set; }

        /// <summary>
        /// 返回HTTP URL模型文件名称
        /// </summary>
        public string HttpUrlFileName
        {
            get
            {
                // Returns the text after the last '/' only when at least two characters follow it.
                // For example, "x/ab" gives "ab", but "x/a" and null come back unchanged. A string
                // with no '/' also comes back whole.
                if (this.HttpUrl != null && this.HttpUrl.Length > 1)
                {
                    int indexOf = this.HttpUrl.LastIndexOf(@"/");
                    if (indexOf + 1 < this.HttpUrl.Length - 1)
                    {
                        return this.HttpUrl.Substring(indexOf + 1);
                    }
                }
                return this.HttpUrl;
            }
        }

        /// <summary>
        /// 返回模型转换过程中压缩文件名称
        /// </summary>
        /// <returns></returns>
        public string GetSvfZipFileNameWithOutExt()
        {
            if (this.IsApiKind2Cloud)
            {
                // In cloud mode no user id is passed to the zip name, because the user id is
                // already a folder in the cloud paths.
                return StringUtil.BuildSvfZipFileName(FileNameGuid, null, false);
            }
            else
            {
                return StringUtil.BuildSvfZipFileName(FileNameGuid, UserId, false);
            }
        }

        /// <summary>
        /// 返回模型传输过程中压缩文件名称
        /// </summary>
        /// <returns></returns>
        public string GetSvfZipFileNameZip()
        {
            return GetSvfZipFileNameWithOutExt() + ".zip";
        }

        /// <summary>
        /// 返回模型传输过程中压缩文件名称绝对路径
        /// </summary>
        /// <returns></returns>
        public string GetFullSvfZipFilePath()
        {

            string result = null;
            // The cloud layout is base/BdipCode/UserId/model/yyyyMM/name.zip; the other layout is
            // base/BdipCode/yyyyMM/model/name.zip.
            if (this.IsApiKind2Cloud)
            {
                //$driver/$BdipCode/UserId/model/yyyyMM/$svfname.zip
                result = Path.Combine(this.LocalBasePath, AppData.BdipCode, this.UserId, this.SubPathModel, this.SubPathYearMonth, GetSvfZipFileNameZip());
            }
            else
            {
                //$driver/$BdipCode/yyyyMM/model/$svfname.zip
                result = Path.Combine(this.LocalBasePath, AppData.BdipCode, this.SubPathYearMonth, this.SubPathModel, GetSvfZipFileNameZip());
            }
            // Passes the full file path to FileAccessHelper.CreateFileDirectory, so asking for the
            // path also prepares its folder.
            FileAccessHelper.CreateFileDirectory(result);
            return result;
        }

        /// <summary>
        /// 返回模型转换过程中压缩文件名称绝对路径
        /// </summary>
        /// <returns></returns>
        public string GetFullSvfZipFilePathWithOutExt()
        {
            string result = null;
            if (this.IsApiKind2Cloud)
            {
                result = Path.Combine(this.LocalBasePath, AppData.BdipCode, this.UserId, this.SubPathModel, this.SubPathYearMonth, GetSvfZipFileNameWithOutExt());
            }
            else
            {
                //$driver/$BdipCode/yyyyMM/model/$svfname
                result = Path.Combine(this.LocalBasePath, AppData.BdipCode, this.SubPathYearMonth, this.SubPathModel, GetSvfZipFileNameWithOutExt());
            }
            // Unlike GetFullSvfZipFilePath, the whole result, including the extensionless name,
            // goes to CreateDirectory, so the name is treated as a folder.
            FileAccessHelper.CreateDirectory(result);
            return result;
        }

        /// <summary>
        /// 返回压缩文件绝对路径
        /// </summary>
        /// <returns></returns>
        public string GetSvfZipFilePathWithOutExt()
        {
            string result = null;
            if (this.IsApiKind2Cloud)
            {
                // Builds a relative, slash-separated path with a leading and trailing '/' and
                // makes no file-system call. For example, the non-cloud form is
                // "/BdipCode/yyyyMM/model/name/".
                result = "/" + AppData.BdipCode + "/" + this.UserId + "/" + this.SubPathModel + "/" + this.SubPathYearMonth + "/" + GetSvfZipFileNameWithOutExt() + "/";
            }
            else
            {
                result = "/" + AppData.BdipCode + "/" + this.SubPathYearMonth + "/" + this.SubPathModel + "/" + GetSvfZipFileNameWithOutExt() + "/";
            }
            return result;
        }


        /// <summary>
        /// 返回原始转换文件新的绝对路径
        /// 注：BIM收藏转换的文件是新文件 不能使用原文件覆盖
        /// </summary>
        /// <returns></returns>
        public string GetFullNewSourceFilePath()
        {
            // Takes the extension of OralSourceFile, which then takes the place of ".zip" in the
            // zip path built for this instance.
            string sourceFilePostfix = FileAccessHelper.GetFileExtention(this.OralSourceFile);
            string result = null;
            if (this.IsApiKind2Cloud)
            {
                // Cloud mode uses the source folder instead of model; the rest of the layout and
                // the GUID name match the zip path.
                result = Path.Combine(this.LocalBasePath, AppData.BdipCode, this.UserId, this.SubPathSource, this.SubPathYearMonth, this.GetSvfZipFileNameZip()).Replace(".zip", sourceFilePostfix);
            }
            else
            {
                // Non-cloud mode puts the source copy next to the zip under the same name.
                // GetFullSvfZipFilePath also prepares that folder.
                result = this.GetFullSvfZipFilePath().Replace(".zip", sourceFilePostfix);
            }

            FileAccessHelper.CreateFileDirectory(result);
            return result;
        }

        /// <summary>
        /// 返回原始转换文件新的相对路径
        /// </summary>
        /// <returns></returns>
        public string GetFullNewSourceFileSubPath()
        {
            // Removes LocalBasePath from the full path, then normalises the rest with
            // StringUtil.DealFilePath.
            string result = this.GetFullNewSourceFilePath().Replace(this.LocalBasePath, string.Empty);
            result = StringUtil.DealFilePath(result);
            return result;
        }



        /// <summary>
        /// 上传文件的名称 不含路径
        /// </summary>
        /// <returns></returns>
        public string GetOralSourceFileName()
        {
            return FileAccessHelper.GetFileOralName(this.OralSourceFile);
        }

        /// <summary>
        /// mas转换云端 专属目录 
        /// </summary>
        /// <returns></returns>
        public string ModelCloudTransPath()
        {
            string result = null;
            if (this.IsApiKind2Cloud)
            {
                // Both modes use base/BdipCode/cloudtrans; the folder is created on every call.
                result = Path.Combine(this.LocalBasePath, AppData.BdipCode, "cloudtrans");
            }
            else
            {
                result = Path.Combine(this.LocalBasePath, AppData.BdipCode, "cloudtrans");
            }
            FileAccessHelper.CreateDirectory(result);
            return result;
        }

        /// <summary>
        /// 模型下载后 暂存地址
        /// </summary>
        /// <returns></returns>
        public string ModelCloudTransDownPath(bool withHttpUrlFileName)
        {
            string result = null;
            if (this.IsApiKind2Cloud)
            {
                result = Path.Combine(this.ModelCloudTransPath(), "down");
            }
            else
            {
                result = Path.Combine(this.ModelCloudTransPath(), "down");
            }
            FileAccessHelper.CreateDirectory(result);
            // The down folder is created before the file name is appended, so only the folder, not
            // the file, is prepared.
            if (withHttpUrlFileName)
            {
                result = Path.Combine(result, this.HttpUrlFileName);
            }
            return result;
        }

  
        /// <summary>
        /// 返回模型转换过程 待转换的本地全路径 带后缀名称 需要上传的转换的zip文件
        /// 注：模型收藏服务器挂掉 转换的文件名称为会名文件
        /// </summary>
        /// <returns></returns>
        public string ModelCloudTransProcessPath()
        {
            string result = null;
            if (this.IsApiKind2Cloud)
            {
                result = Path.Combine(this.ModelCloudTransPath(), "process");
            }
            else
            {
                result = Path.Combine(this.ModelCloudTransPath(), "process");
            }
            FileAccessHelper.CreateDirectory(result);
            // OralSourceFile must not be null. Its extension is removed with Replace, and the rest
            // is combined under cloudtrans/process after that folder is created.
            string postfiyName = FileAccessHelper.GetFileExtention(this.OralSourceFile);
            string temp = this.OralSourceFile.Replace(postfiyName,"");
            result = Path.Combine(result, temp);
            return result;
        }

        /// <summary>
        /// 返回模型转换过程 待转换的本地全路径 带后缀名称 需要上传的转换的zip文件
        /// 注：模型收藏服务器挂掉 转换的文件名称为会名文件
        /// </summary>
        /// <returns></returns>
        public string ModelCloudTransProcessZipFile()
        {
            string result = null;
            if (this.IsApiKind2Cloud)
            {
                result = Path.Combine(this.ModelCloudTransPath(), "process");
            }
            else
            {
                result = Path.Combine(this.ModelCloudTransPath(), "process");
            }
            FileAccessHelper.CreateDirectory(result);
            string postfiyName = FileAccessHelper.GetFileExtention(this.OralSourceFile);
            string temp = this.OralSourceFile.Replace(postfiyName, "");
            // Same as ModelCloudTransProcessPath with ".zip" appended to the extensionless source
            // name.
            temp +=".zip";
            result = Path.Combine(result, temp);
            return result;
        }

        public string ModelCloudTransProcessZipFileName
        {
            get {
                // Reading this generates FileNameGuid if none exists yet, which fixes the name for
                // every later path from this instance.
                string result = this.FileNameGuid + ".zip";
                return result;
            }
        }
    }
}
