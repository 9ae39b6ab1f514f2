/*
 * Describes one conversion feature offered to the user: its type, its text, whether it can be
 * used, and whether it is currently chosen. Every value except Selected is fixed at construction,
 * and ChangeSelected is the only way to change the choice afterwards.
 */
using System.Collections.Generic;
using Obmevan.ForgeEngine.Common.Formats.Svf.Navisworks;

namespace RenreVia.BimEngine.Navisworks.Core.Cs
{
    /// <summary>
    /// 转换功能项
    /// </summary>
    public class FeatureInfo
    {
        public FeatureType Type { get; }

        public string Title { get; }

        public string Description { get; }

        /// <summary>
        /// 可用（不可用的功能不参与转换）
        /// </summary>
        public bool Enabled { get; }

        public bool Selected { get; private set; }

        public FeatureInfo(FeatureType type, string title, string description, bool enabled, bool selected)
        {
            Type = type;
            Title = title;
            Description = description;
            Enabled = enabled;
            Selected = selected;
        }

        /// <summary>
        /// 改变选中状态（features 为全部功能项）
        /// </summary>
        public void ChangeSelected(List<FeatureInfo> features, bool selected)
        {
            Selected = selected;
        }
    }
}
