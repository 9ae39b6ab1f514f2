/*
 * Extends the shared local-path rules with the Navisworks document. Assigning Models also
 * recomputes OralSourceFile from the first model, so the source path follows the last document
 * set. GetFullSvfZipFilePath wraps the base method: it sets FileNameGuid first when a name is
 * given and returns an empty string instead of throwing.
 */
using Autodesk.Navisworks.Api;
using System;

namespace RenreVia.BimEngine.Navisworks.Core.Model
{
    /// <summary>
    /// 轻量化文件的本地路径（规则同桌面端），源文件取自 Navisworks 文档中的第一个模型
    /// </summary>
    public class PathEntity : ZenlaVia.Core.Model.Paths.PathEntity
    {
        private DocumentModels models;

        /// <summary>
        /// 当前文档的模型；第一个模型的源文件作为上传的源文件
        /// </summary>
        public DocumentModels Models
        {
            get { return models; }
            set
            {
                models = value;
                // Runs on every assignment, including null, and a null assignment sets
                // OralSourceFile to null.
                OralSourceFile = GetNWModelFirstOralFileName();
            }
        }

        /// <summary>
        /// 第一个模型的源文件全路径（没有源文件时取其载入的文件）
        /// </summary>
        public string GetNWModelFirstOralFileName()
        {
            Autodesk.Navisworks.Api.Model model = models?.First;
            if (model == null)
            {
                return null;
            }
            return string.IsNullOrEmpty(model.SourceFileName) ? model.FileName : model.SourceFileName;
        }

        /// <summary>
        /// 轻量化包的全路径并建好其目录；fileName 不为空时作为文件名（不含扩展名）。
        /// 本地模型路径未设置或目录无法创建时返回空
        /// </summary>
        public string GetFullSvfZipFilePath(string fileName)
        {
            if (string.IsNullOrEmpty(LocalBasePath))
            {
                return string.Empty;
            }
            if (!string.IsNullOrEmpty(fileName))
            {
                // FileNameGuid stays set after the call, so a later call with an empty name reuses
                // this one.
                FileNameGuid = fileName;
            }
            try
            {
                return GetFullSvfZipFilePath();
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }
    }
}
