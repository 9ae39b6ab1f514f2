/*
 * Wraps one tree node's payload and exposes a display name, a tree id, a project id and a model
 * flag that work in both API modes. Init keeps the raw object and casts it into the field that
 * matches AppData.IsApiKind2Cloud. Each getter reads that flag again and uses only the fields of
 * the current mode. If the flag changes after Init, the getters find their fields empty and return
 * their defaults.
 */
using RenreVia.BimEngine.Navisworks.Core.Common;

namespace RenreVia.BimEngine.Navisworks.Core.Model
{
    /// <summary>
    /// TreeNodeData entity
    /// </summary>
    public class TreeNodeDataEntity
    {
        /// <summary>
        /// IsModeNode
        /// </summary>
        public bool IsModeNode { get; set; }

        /// <summary>
        /// DataModelTreeEntity
        /// </summary>
        public ModelTreeEntity DataModelTreeEntity { get; set; }

        /// <summary>
        /// DataTreeMenuEntity
        /// </summary>
        public TreeMenuEntity DataTreeMenuEntity { get; set; }

        /// <summary>
        /// LvmNodetemtity
        /// </summary>
        public LvmNodeEntity DataLvmNodeEntity { get; set; }

        /// <summary>
        /// 数据
        /// </summary>
        public object Data { get; set; }

        /// <summary>
        /// 初始化
        /// </summary>
        public TreeNodeDataEntity Init(object data)
        {
            // Null data returns null instead of this, so a caller chaining new
            // TreeNodeDataEntity().Init(x) must check the result.
            if(data == null)
                return null;
            Data = data;
            if (AppData.IsApiKind2Cloud)
            {
                // In cloud mode only a ModelTreeEntity is taken, and the entity itself says
                // whether it is a model node; any other object leaves IsModeNode as it was.
                DataModelTreeEntity = data as ModelTreeEntity;
                if(DataModelTreeEntity != null)
                {
                    IsModeNode = DataModelTreeEntity.ReadIsModeNode();
                }
            }
            else
            {
                // Both casts are tried: a TreeMenuEntity clears IsModeNode and an LvmNodeEntity
                // sets it. An object of neither type leaves IsModeNode unchanged, which is false
                // on a fresh instance.
                DataTreeMenuEntity = data as TreeMenuEntity;
                DataLvmNodeEntity = data as LvmNodeEntity;
                if (DataTreeMenuEntity != null)
                {
                    IsModeNode = false;
                }
                if (DataLvmNodeEntity != null)
                {
                    IsModeNode = true;
                }
            }
            return this;
        }

        /// <summary>
        /// 展示的名称
        /// </summary>
        public string TextName
        {
            get
            {
                if (AppData.IsApiKind2Cloud)
                {
                    if (DataModelTreeEntity != null)
                    {
                        return DataModelTreeEntity.nodeName;
                    }
                }
                else
                {
                    if (DataTreeMenuEntity != null)
                    {
                        return DataTreeMenuEntity.name;
                    }

                    if (DataLvmNodeEntity != null)
                    {
                        return DataLvmNodeEntity.name;
                    }
                }
                // Reached when the current mode's entity is missing, including for an object of
                // neither type.
                return string.Empty;
            }
        }

        /// <summary>
        /// 模型树的树ID
        /// </summary>
        public long TreeId
        {
            get
            {
                if (AppData.IsApiKind2Cloud)
                {
                    if (DataModelTreeEntity != null)
                    {
                        return DataModelTreeEntity.id;
                    }
                }
                else
                {
                    if (DataTreeMenuEntity != null)
                    {
                        return DataTreeMenuEntity.id;
                    }
                }
                // A model node outside cloud mode has no tree id here, so it also gets 0.
                return 0;
            }
        }

        /// <summary>
        /// 项目Id
        /// </summary>
        public string Projectid
        {
            get
            {
                // Cloud mode has no project id here and always falls through to the empty string.
                if (AppData.IsApiKind2Cloud)
                {
                }
                else
                {
                    if (DataTreeMenuEntity != null)
                    {
                        return DataTreeMenuEntity.list;
                    }
                }
                return string.Empty;
            }
        }
    }
}
