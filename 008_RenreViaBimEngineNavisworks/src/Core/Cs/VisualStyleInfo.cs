using System.Collections.Generic;
using Obmevan.ForgeEngine.Common.Formats.Svf.Navisworks;

namespace RenreVia.BimEngine.Navisworks.Core.Cs
{
    /// <summary>
    /// 显示样式
    /// </summary>
    public class VisualStyleInfo
    {
        /// <summary>
        /// 名称
        /// </summary>
        public string Key { get; }

        /// <summary>
        /// 显示文本
        /// </summary>
        private string Text { get; }

        /// <summary>
        /// 功能集
        /// </summary>
        public Dictionary<FeatureType, bool> Features { get; }

        /// <summary>
        /// 构造
        /// </summary>
        /// <param name="key">名称</param>
        /// <param name="text">显示文本</param>
        /// <param name="features">功能集</param>
        public VisualStyleInfo(string key, string text, Dictionary<FeatureType, bool> features)
        {
            // The dictionary is stored by reference, so later changes by the caller show through
            // Features.
            Key = key;
            Text = text;
            Features = features;
        }

        /// <summary>
        /// 显示文本
        /// </summary>
        public override string ToString()
        {
            // Returns the display text so list controls that call ToString show it instead of the
            // key; a null text shows as blank.
            return Text;
        }
    }
}
