/*
 * Index of the per-platform settings, keyed by BdipCode.
 */
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.Conf
{
    /// <summary>
    /// 配置索引（Conf\Index.conf）：按 BdipCode 列出各平台的配置
    /// </summary>
    public class ConfigurationEntity
    {
        public Dictionary<string, ConfigurationItemEntity> Items { get; set; } = new Dictionary<string, ConfigurationItemEntity>();

        public void AppendOrUpdateItem(ConfigurationItemEntity item)
        {
            // Indexer assignment replaces an entry with the same BdipCode instead of throwing; a
            // null BdipCode throws ArgumentNullException.
            Items[item.BdipCode] = item;
        }
    }
}
