/*
 * Keeps process-wide caches as static members: the user's project list with derived counts, and
 * model file info keyed by guid. The dictionary is created on first access through
 * ModelfileInfoList, and the save and read helpers always go through that property, so assigning
 * null just makes the next access start empty.
 */
using ZenlaVia.Core.Model.Api;
using ZenlaVia.Core.Model.ModelTrans;
using System.Collections.Generic;

namespace ZenlaVia.Core.Commons
{
    public class CacheData
    {
        public static string BASE_URL = "";
        public static List<ProjectModelDto> MyProjectModels
        {
            get; set;
        }
        /// <summary>
        /// Zero when the list is unset.
        /// </summary>
        public static int MyProjectCount
        {
            get
            {
                return MyProjectModels == null ? 0 : MyProjectModels.Count;
            }
        }
        /// <summary>
        /// Sums the lvmList sizes of all projects, counting a null list as zero; projects with 3,
        /// null and 2 give 5.
        /// </summary>
        public static int MyProjectModelsCount
        {
            get
            {
                int count = 0;
                if (MyProjectModels != null)
                {
                    foreach (ProjectModelDto p in MyProjectModels)
                    {
                        count += p.lvmList == null ? 0 : p.lvmList.Count;
                    }
                }
                return count;
            }
        }

        #region ModelfileInfo
        /// <summary>
        /// Reading this field directly can give null, whereas ModelfileInfoList never does.
        /// </summary>
        public static Dictionary<string, ModelfileInfo> modelfileInfoList;

        public static Dictionary<string, ModelfileInfo> ModelfileInfoList
        {
            get
            {
                if (modelfileInfoList == null)
                {
                    modelfileInfoList = new Dictionary<string, ModelfileInfo>();
                }
                return modelfileInfoList;
            }
            set => modelfileInfoList = value;
        }

        /// <summary>
        /// 保存模型信息到缓存
        /// </summary>
        /// <param name="modelfileInfo"></param>
        /// <param name="replaceIfExsits"></param>
        /// <returns></returns>
        public static bool SaveModelFileInfo(ModelfileInfo modelfileInfo, bool replaceIfExsits = true)
        {
            // Null info or an empty guid returns false. An existing guid is overwritten only when
            // replaceIfExsits is true, yet true is returned either way, so true means the guid is
            // cached, not that this object was stored.
            if (modelfileInfo == null || string.IsNullOrEmpty(modelfileInfo.guid))
                return false;
            if (ModelfileInfoList.ContainsKey(modelfileInfo.guid))
            {
                if (replaceIfExsits)
                {
                    ModelfileInfoList[modelfileInfo.guid] = modelfileInfo;
                }
            }
            else
            {
                ModelfileInfoList.Add(modelfileInfo.guid, modelfileInfo);
            }
            return true;
        }
        /// <summary>
        /// 保存模型信息列表到缓存
        /// </summary>
        /// <param name="modelfileInfoList"></param>
        /// <param name="replaceIfExsits"></param>
        public static void SaveModelFileInfoList(List<ModelfileInfo> modelfileInfoList, bool replaceIfExsits = true)
        {
            // Entries without a guid are skipped, and a repeated guid overwrites the earlier entry
            // only when replacing is allowed.
            if (modelfileInfoList != null && modelfileInfoList.Count > 0)
            {
                foreach (ModelfileInfo modelfileInfo in modelfileInfoList)
                {
                    SaveModelFileInfo(modelfileInfo, replaceIfExsits);
                }
            }
        }

        /// <summary>
        /// 从缓存中得到模型缓存数据
        /// </summary>
        /// <param name="guid"></param>
        /// <param name="saveIfNotExsits">如果不存则旧存放</param>
        /// <param name="saveModelFileInfo"></param>
        /// <returns></returns>
        public static ModelfileInfo ReadModelfileInfo(string guid, bool saveIfNotExsits = true, ModelfileInfo saveModelFileInfo = null)
        {
            if (string.IsNullOrEmpty(guid))
                return null;
            // saveModelFileInfo is stored without replacing, under its own guid, which need not
            // match the requested one; with the default null nothing is stored.
            if (saveIfNotExsits)
                SaveModelFileInfo(saveModelFileInfo, false);
            return ModelfileInfoList.ContainsKey(guid) ? ModelfileInfoList[guid] : null;
        }
        #endregion
    }
}
