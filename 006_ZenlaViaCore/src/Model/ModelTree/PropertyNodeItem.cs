/*
 * Wraps one row of the model list tree, with links to its parent and children and whichever
 * payload fits the row: ProjectInfo for a project row or a model payload. Every model-facing
 * member checks AppData.IsApiKind2Cloud. In that mode it reads ModelTreeEntityData, otherwise
 * LvmNodeEntityData or TreeMenuEntityData. It returns an empty string or false when the payload it
 * needs is null. In cloud mode the model-node test (nodeType 1) also gates names and local paths,
 * so project and specialty rows yield nothing there.
 */
using System;
using System.Collections.Generic;
using ZenlaVia.Core.Model.Upload;
using ZenlaVia.Core.Utils;
using ZenlaVia.Core.Commons;

namespace ZenlaVia.Core.Model.ModelTree
{
    /// <summary>
    /// 列表层级
    /// Item
    ///  Project :  ProjectInfo
    ///  LvmNode :  ModelTreeEntity    ||  TreeMenuEntity + LvmNodeEntity
    /// </summary>
    public class PropertyNodeItem
    {
        public ConstantDefine.DiffModelTypeDefine DiffModelType { get; set; }
        public string Icon { get; set; }
        public string DisplayName { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// 父级对象 
        /// </summary>
        public PropertyNodeItem Parent { get; set; }

        public List<PropertyNodeItem> Children { get; set; }


        #region Item 的值

        public ModelTreeEntity ModelTreeEntityData { get; set; }


        public ProjectInfoEntity ProjectInfo { get; set; }


        public TreeMenuEntity TreeMenuEntityData { get; set; }


        public LvmNodeEntity LvmNodeEntityData { get; set; }

        #endregion
        public string DiffModelTypeLabel
        {
            get
            {
                // The enum member with value 0 shows as an empty label; any other value shows its
                // enum name.
                return (int)this.DiffModelType == 0 ? string.Empty : this.DiffModelType.ToString();
            }
        }

        public PropertyNodeItem()
        {
            // Children starts as an empty list, so callers can add to it without a null check.
            this.Children = new List<PropertyNodeItem>();
        }


        /// <summary>
        /// 查找装备区区域
        /// </summary>
        /// <returns></returns>
        public string FeatchParentTreeDisplayName(bool withDisplayName = true)
        {
            // The project name comes only from this row's own ProjectInfo, not from its parents'.
            // Each ancestor's DisplayName is put in front with " / ". For example, row C under B
            // under root A, with project "P", gives "P : A / B / C". Without a project name the "
            // : " prefix is left out.
            string result = this.ProjectInfo == null ? null : this.ProjectInfo.name;
            string labelAppend = withDisplayName ? this.DisplayName : string.Empty;
            for (PropertyNodeItem item = this.Parent; item != null; item = item.Parent)
            {
                labelAppend = item.DisplayName + " / " + labelAppend;
            }
            if (!string.IsNullOrEmpty(result))
            {
                labelAppend = result + " : " + labelAppend;
            }
            return labelAppend;
        }

        /// <summary>
        /// 属性对象所属的工程区域
        /// </summary>
        public string BelongParentPath
        {
            get
            {
                // Leaves out this row's own name, so the text ends in a separator, e.g. "P : A / B
                // / ".
                return FeatchParentTreeDisplayName(false);
            }
        }

        /// <summary>
        /// 读取模型ID
        /// </summary>
        public string ModelDataId
        {
            get
            {
                // Cloud mode uses the tree node id, whatever its nodeType; the other mode uses the
                // LvmNodeEntity id.
                if (AppData.IsApiKind2Cloud)
                {
                    return this.ModelTreeEntityData != null ? this.ModelTreeEntityData.id + "" : string.Empty;
                }
                else
                {
                    return this.LvmNodeEntityData != null ? this.LvmNodeEntityData.id + "" : string.Empty;
                }
            }

        }

        /// <summary>
        /// 读取模型菜单Id
        /// </summary>
        public string ModelTreeMenuId
        {
            get
            {
                // In cloud mode the menu Id is the same ModelTreeEntityData.id that ModelDataId
                // returns; the other mode takes TreeMenuEntity.id.
                if (AppData.IsApiKind2Cloud)
                {
                    return this.ModelTreeEntityData != null ? this.ModelTreeEntityData.id + "" : string.Empty;
                }
                else
                {
                    return this.TreeMenuEntityData != null ? this.TreeMenuEntityData.id + "" : string.Empty;
                }
            }

        }

        /// <summary>
        /// 读取模型名称
        /// 注：项目节点属未模型节点
        /// </summary>
        public string ModelDataName
        {
            get
            {
                if (AppData.IsApiKind2Cloud)
                {
                    // Cloud mode returns modelName only for model nodes (nodeType 1); project and
                    // specialty nodes give an empty string.
                    return this.ModelTreeEntityData != null && this.ModelTreeEntityData.ReadIsModeNode() ? this.ModelTreeEntityData.modelName : string.Empty;
                }
                else
                {
                    return this.LvmNodeEntityData != null ? this.LvmNodeEntityData.name : string.Empty;
                }
            }
        }

        public string ReadLocal3dsvfFullUrl()
        {
            if (AppData.IsApiKind2Cloud)
            {
                // In cloud mode this goes through ModelTreeEntity.ReadLocal3dsvfFullUrl, which may
                // trim and store back that entity's file3dUrl.
                return this.ModelTreeEntityData != null && this.ModelTreeEntityData.ReadIsModeNode() ? this.ModelTreeEntityData.ReadLocal3dsvfFullUrl() : string.Empty;
            }
            else
            {
                return this.LvmNodeEntityData != null ? this.LvmNodeEntityData.ReadLocal3dsvfFullUrl() : string.Empty;
            }
        }

        /// <summary>
        /// 是否存在本地缓存模型路径
        /// </summary>
        /// <returns></returns>
        public bool HasLocal3dsvfFullUrl()
        {
            if (AppData.IsApiKind2Cloud)
            {
                return this.ModelTreeEntityData != null && this.ModelTreeEntityData.ReadIsModeNode() ? this.ModelTreeEntityData.HasLocal3dsvfFullUrl() : false;
            }
            else
            {
                return this.LvmNodeEntityData != null ? this.LvmNodeEntityData.HasLocal3dsvfFullUrl() : false;
            }
        }

        /// <summary>
        /// 是否存在本地缓存模型路径
        /// </summary>
        /// <returns></returns>
        public bool Has3dsvfFullUrl()
        {
            if (AppData.IsApiKind2Cloud)
            {
                // Runs the same checks and gives the same result as HasLocal3dsvfFullUrl.
                return this.ModelTreeEntityData != null && this.ModelTreeEntityData.ReadIsModeNode() ? this.ModelTreeEntityData.HasLocal3dsvfFullUrl() : false;
            }
            else
            {
                return this.LvmNodeEntityData != null ? this.LvmNodeEntityData.HasLocal3dsvfFullUrl() : false;
            }
        }

        /// <summary>
        /// 是否设置远程URL
        /// </summary>
        /// <returns></returns>
        public bool Has3dsvfUrl()
        {
            if (AppData.IsApiKind2Cloud)
            {
                // Only tells whether a remote URL is set; whether a local file exists is not
                // checked.
                return this.ModelTreeEntityData != null && this.ModelTreeEntityData.ReadIsModeNode() ? this.ModelTreeEntityData.Has3dsvfUrl() : false;
            }
            else
            {
                return this.LvmNodeEntityData != null ? this.LvmNodeEntityData.Has3dsvfUrl() : false;
            }
        }

        /// <summary>
        /// 读取本地模型路径
        /// </summary>
        /// <returns></returns>
        public string ReadLocalModelPath()
        {
            String result = this.ReadLocal3dsvfFullUrl();
            // Takes the folder part of the local svf path through
            // FileAccessHelper.GetFileDirectory.
            result = FileAccessHelper.GetFileDirectory(result);
            return result;
        }
    }
}
