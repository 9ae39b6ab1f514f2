/*
 * Holds an app's update list and reports which items still need a download or an install, and
 * whether all are done. Items are matched by Id only: FindItemById scans the list and returns the
 * first match. Merge and AppendOrUpdateItem use that match to update an existing item in place, or
 * append the item when none matches. UpdateList is created on first read, so reading it through
 * the property never gives null.
 */
using System;
using System.Collections.Generic;
using ZenlaVia.Core.Commons;


namespace ZenlaVia.Core.Model.Update
{
    public class UpdateListEntity
    {
        public String Id { get; set; }

        /// <summary>
        /// 更新列表 更新时的名字
        /// </summary>
        public String Label { get; set; }

        public String BdipCode{ get; set; }
        public int AppVer1{ get; set; }
        public int AppVer2 { get; set; }
        public string CreateTime { get; set; }
        public string UpdateTime { get; set; }

        private List<UpdateItemEntity> updateList { get; set; }
        public List<UpdateItemEntity> UpdateList
        {
            get
            {
                // Assigning null through the setter is allowed; the next read replaces it with a
                // new empty list.
                if (updateList == null) updateList = new List<UpdateItemEntity>();
                return updateList;
            }
            set { updateList = value; }
        }

        /// <summary>
        /// 获取需要下载 组建更新包
        /// </summary>
        /// <param name="appVer1"></param>
        /// <param name="appVer2"></param>
        /// <returns></returns>
        public List<UpdateItemEntity> FindNeedDownloadList(int appVer1, int appVer2)
        {
            // Keeps list order and filters with UpdateItemEntity.NeedDownload, using the caller's
            // version numbers; FindNeedInstallList does the same with NeedInstall.
            List<UpdateItemEntity> items = this.UpdateList;
            List<UpdateItemEntity> results = new List<UpdateItemEntity>();
            foreach (UpdateItemEntity item in items)
            {
                if (item.NeedDownload(appVer1, appVer2)) {
                    results.Add(item);
                }
            }
            return results;
        }

        /// <summary>
        /// 获取需要安装的更新项 
        /// 已经下载成功 和 未执行过安装成功
        /// </summary>
        /// <param name="appVer1"></param>
        /// <param name="appVer2"></param>
        /// <returns></returns>
        public List<UpdateItemEntity> FindNeedInstallList(int appVer1, int appVer2)
        {
            List<UpdateItemEntity> items = this.UpdateList;
            List<UpdateItemEntity> results = new List<UpdateItemEntity>();
            foreach(UpdateItemEntity item in items)
            {
                if (item.NeedInstall(appVer1, appVer2))
                {
                    results.Add(item);
                }
            }
            return results;
        }

        /// <summary>
        /// 合并两个 UpdateListEntity
        /// </summary>
        /// <param name="updateListEntity"></param>
        /// <returns></returns>
        public UpdateListEntity Merge(UpdateListEntity updateListEntity)
        {
            // A null list or an empty incoming list leaves this list unchanged.
            if (updateListEntity == null || updateListEntity.UpdateList.Count == 0) return this;
            UpdateItemEntity item = null;
            Dictionary<String, Object> proccessMap = new Dictionary<string, Object>();
            foreach (UpdateItemEntity newItem in updateListEntity.UpdateList)
            {
                // An incoming item whose Id matches an existing one is merged into it and
                // recorded. If such a matched Id appears twice in the incoming list,
                // Dictionary.Add throws ArgumentException.
                item = this.FindItemById(newItem.Id);
                if (item != null) {
                    item.Merge(newItem);
                    proccessMap.Add(newItem.Id,null);
                }
            }
            foreach (UpdateItemEntity newItem in updateListEntity.UpdateList)
            {
                // The second pass appends every incoming item that was not recorded. This includes
                // items with an empty Id, which FindItemById never matches. The appended objects
                // are the incoming ones themselves.
                if (!proccessMap.ContainsKey(newItem.Id)) {
                    this.UpdateList.Add(newItem);
                }
            }
            return this;
        }



        /// <summary>
        /// 按照Item的ID查找Item
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public UpdateItemEntity FindItemById(String id)
        {
            // A null or empty id returns null without scanning.
            if (string.IsNullOrEmpty(id)) return null;
            foreach (UpdateItemEntity item in this.UpdateList)
            {
                if (item.Id == id) return item;
            }
            return null;
        }

        /// <summary>
        /// 追加或更新Item
        /// 1. 根据Item的ID 如果ID存在则 覆盖 并返回false
        /// 2. 根据Item的ID 如果ID不存在 则 追加 返回 true
        /// </summary>
        /// <param name="item">更新项</param>
        /// <returns>true: 追加 false:覆盖</returns>
        public bool AppendOrUpdateItem(UpdateItemEntity item)
        {
            // item must not be null, since its Id is read first. A match is updated through
            // UpdateItemEntity.Merge rather than replaced, so its versions and states stay as they
            // were.
            UpdateItemEntity curitem = this.FindItemById(item.Id);
            if (curitem != null)
            {
                curitem.Merge(item);
                return false;
            }
            else
            {
                this.UpdateList.Add(item);
                return true;
            }
        }

        /// <summary>
        /// 全部Item是否已经下载且安装成功
        /// </summary>
        public bool HasAllSuccess
        {
            get
            {
                // Starts true, so an empty list counts as all done. The loop stops at the first
                // item that is not both downloaded and installed.
                bool result = true;
                foreach (UpdateItemEntity item in this.UpdateList)
                {
                    result = result && item.HasAllSuccess;
                    if (!result)
                    {
                        break;
                    }
                }
                return result;
            }
        }



    }
    
}
