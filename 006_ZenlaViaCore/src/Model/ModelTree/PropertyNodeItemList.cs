/*
 * Keeps a list of selected nodes matched by Name, and records which nodes play the base and
 * increment roles in a comparison. Roles are stored only as names and resolved through the list on
 * each read. Setting a role adds the node, marks its DiffModelType, resets other nodes that held
 * that role, and clears the other role if it named the same node. Remove(string) also resets the
 * node's type and clears its roles; Remove(PropertyNodeItem) only removes.
 */
using static ZenlaVia.Core.Commons.ConstantDefine;
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.ModelTree
{
    public class PropertyNodeItemList
    {
        /// <summary>
        /// 作对比使用的基模型名称
        /// </summary>
        private string diffBaseModelName;

        /// <summary>
        /// 作对比使用的增量模型名称
        /// </summary>
        private string diffIncrementModelName;

        /// <summary>
        /// 已选中的节点列表
        /// </summary>
        private List<PropertyNodeItem> selectedModelList;
        /// <summary>
        /// Created lazily. Assigning null makes the next read create a fresh empty list. Replacing
        /// the list leaves the role names as they are.
        /// </summary>
        public List<PropertyNodeItem> SelectedModelList
        {
            get
            {
                if (selectedModelList == null)
                {
                    selectedModelList = new List<PropertyNodeItem>();
                }
                return selectedModelList;
            }
            set
            {
                selectedModelList = value;
            }
        }

        /// <summary>
        /// 查找模型节点
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public PropertyNodeItem FindOne(string name)
        {
            // Matches on Name and returns the first hit. It returns null for an empty list, an
            // empty name, or no match.
            if (SelectedModelList.Count == 0 || string.IsNullOrEmpty(name))
            {
                return null;
            }
            return SelectedModelList.Find(c => c.Name == name);
        }

        /// <summary>
        /// 查找模型节点
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        public PropertyNodeItem FindOne(PropertyNodeItem item)
        {
            // Compares only item.Name, so a different instance with the same name is found.
            if (SelectedModelList.Count == 0 || item == null)
            {
                return null;
            }
            return SelectedModelList.Find(c => c.Name == item.Name);
        }

        /// <summary>
        /// 是否存在模型节点
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public bool Has(string name)
        {
            return FindOne(name) != null;
        }

        /// <summary>
        /// 是否存在模型节点
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        public bool Has(PropertyNodeItem item)
        {
            return FindOne(item) != null;
        }

        /// <summary>
        /// 添加模型节点
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        public bool Add(PropertyNodeItem item)
        {
            // Returns true both when the item is appended and when a same-named node is already
            // present. In the second case the existing node stays and the new one is not added.
            // Only a null or unnamed item returns false.
            if (item == null || string.IsNullOrEmpty(item.Name))
                return false;
            var hasOne = Has(item);
            if (!hasOne)
            {
                SelectedModelList.Add(item);
            }
            return true;
        }

        /// <summary>
        /// 移除模型节点
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        public bool Remove(PropertyNodeItem item)
        {
            if (item == null || string.IsNullOrEmpty(item.Name))
                return false;
            // Walks backwards so that removing entries does not skip any. Every node with the name
            // is removed, but its DiffModelType and the role names are left as they were.
            for (var i = SelectedModelList.Count - 1; i >= 0; i--)
            {
                var node = SelectedModelList[i];
                if (node.Name == item.Name)
                {
                    SelectedModelList.Remove(node);
                }
            }
            return true;
        }

        /// <summary>
        /// 移除模型节点
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public bool Remove(string name)
        {
            if (name == null || string.IsNullOrEmpty(name))
                return false;
            for (var i = SelectedModelList.Count - 1; i >= 0; i--)
            {
                var node = SelectedModelList[i];
                if (node.Name == name)
                {
                    // Resets the node to 普通模型 before removal and clears any role that pointed to
                    // this name. After that, the DiffBaseModel or DiffIncrementModel getter
                    // returns null.
                    node.DiffModelType = DiffModelTypeDefine.普通模型;
                    SelectedModelList.Remove(node);
                    if (diffBaseModelName == name)
                    {
                        diffBaseModelName = null;
                    }
                    if (diffIncrementModelName == name)
                    {
                        diffIncrementModelName = null;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// 得到原模型
        /// </summary>
        public PropertyNodeItem DiffBaseModel
        {
            // Resolves the stored name through the list, so it returns null once that node has
            // been removed.
            get { return FindOne(diffBaseModelName); }
            set
            {
                // A null or unnamed value is ignored, and the current base stays as it is.
                if ((value != null) && !string.IsNullOrEmpty(value.Name))
                {
                    diffBaseModelName = value.Name;
                    Add(value);
                    var fistValue = 0;
                    // Every node with the new base's name is marked 原模型. Any other node previously
                    // marked 原模型 falls back to 普通模型, so at most one name carries that mark.
                    for (var i = SelectedModelList.Count - 1; i >= 0; i--)
                    {
                        var node = SelectedModelList[i];
                        if (node.Name == value.Name)
                        {
                            node.DiffModelType = DiffModelTypeDefine.原模型;
                            continue;
                        }
                        if (node.DiffModelType == DiffModelTypeDefine.原模型
                            || (node.DiffModelType == DiffModelTypeDefine.对比模型 && fistValue > 0))
                        {
                            node.DiffModelType = DiffModelTypeDefine.普通模型;
                        }
                    }
                    // A node cannot hold both roles. If A was the increment and is now made the
                    // base, A is marked 原模型 and the increment name is cleared, so IsReadyForDiff
                    // becomes false.
                    if (diffBaseModelName == diffIncrementModelName)
                    {
                        diffIncrementModelName = null;
                    }
                }
            }
        }

        /// <summary>
        /// 得到对比模型
        /// </summary>
        public PropertyNodeItem DiffIncrementModel
        {
            get { return FindOne(diffIncrementModelName); }
            set
            {
                // A null or unnamed value is ignored, and the current increment stays as it is.
                if ((value != null) && !string.IsNullOrEmpty(value.Name))
                {
                    diffIncrementModelName = value.Name;
                    Add(value);
                    var fistValue = 0;
                    // Every node with the new increment's name is marked 对比模型. Any other node
                    // previously marked 对比模型 falls back to 普通模型.
                    for (var i = SelectedModelList.Count - 1; i >= 0; i--)
                    {
                        var node = SelectedModelList[i];
                        if (node.Name == value.Name)
                        {
                            node.DiffModelType = DiffModelTypeDefine.对比模型;
                            continue;
                        }
                        if (node.DiffModelType == DiffModelTypeDefine.对比模型
                            || (node.DiffModelType == DiffModelTypeDefine.原模型 && fistValue > 0))
                        {
                            node.DiffModelType = DiffModelTypeDefine.普通模型;
                        }
                    }
                    // Mirrors the base setter: choosing the current base as the increment clears
                    // the base name.
                    if (diffIncrementModelName == diffBaseModelName)
                    {
                        diffBaseModelName = null;
                    }
                }
            }
        }

        /// <summary>
        /// 是否已准备好模型比对
        /// </summary>
        public bool IsReadyForDiff => DiffBaseModel != null && DiffIncrementModel != null;
    }
}
