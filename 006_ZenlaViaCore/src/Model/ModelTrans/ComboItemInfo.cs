/*
 * Pairs an integer code with display text and shows that text through ToString. Static builders
 * create one item per GroupByLevelType member, and the matching Is… methods test Value against
 * that member.
 */
using static ZenlaVia.Core.Commons.ConstantDefine;
using System;

namespace ZenlaVia.Core.Model.ModelTrans
{
    [Serializable]
    public class ComboItemInfo
    {
        /// <summary>
        /// Value is fixed at construction. The parameterless constructor leaves it at 0, which
        /// matches no GroupByLevelType member, so all four Is… checks return false for such an
        /// item.
        /// </summary>
        public int Value { get; }

        /// <summary>
        /// Text can only be reached through ToString. It stays null when the parameterless
        /// constructor is used.
        /// </summary>
        private string Text { get; }

        public ComboItemInfo()
        {

        }

        public ComboItemInfo(int value, string text)
        {
            Value = value;
            Text = text;
        }

        public override string ToString()
        {
            // ToString returns Text, so any control that renders items with ToString shows this
            // string. An item from the parameterless constructor returns null.
            return Text;
        }

        public static ComboItemInfo BuildGroupByLevelNavisworks(string text)
        {
            return new ComboItemInfo((int)GroupByLevelType.GroupByLevelNavisworks, text);
        }

        public static ComboItemInfo BuildGroupByLevelBoundingBox(string text)
        {
            return new ComboItemInfo((int)GroupByLevelType.GroupByLevelBoundingBox, text);
        }

        public static ComboItemInfo BuildGroupByLevelDefault(string text)
        {
            return new ComboItemInfo((int)GroupByLevelType.GroupByLevelDefault, text);
        }


        public static ComboItemInfo BuildGroupByLevelDisable(string text)
        {
            return new ComboItemInfo((int)GroupByLevelType.GroupByLevelDisable, text);
        }

        /// <summary>
        /// 按标高分组 - naviswork
        /// </summary>
        /// <returns></returns>
        public bool IsGroupByLevelNavisworks()
        {
            return (int)GroupByLevelType.GroupByLevelNavisworks == Value;
        }

        /// <summary>
        /// 按标高分组 - 包围盒
        /// </summary>
        /// <returns></returns>
        public bool IsGroupByLevelBoundingBox()
        {
            return (int)GroupByLevelType.GroupByLevelBoundingBox == Value;
        }

        /// <summary>
        /// 按标高分组 - 百度默认
        /// </summary>
        /// <returns></returns>
        public bool IsGroupByLevelDefault()
        {
            return (int) GroupByLevelType.GroupByLevelDefault == Value;
        }

        /// <summary>
        /// 按标高分组 - 不分组
        /// </summary>
        /// <returns></returns>
        public bool IsGroupByLevelDisable()
        {
            return (int)GroupByLevelType.GroupByLevelDisable == Value;
        }

        /// <summary>
        /// The members start at 1, so the default Value of 0 is left outside every grouping mode.
        /// </summary>
        public enum GroupByLevelType : int
        {
            GroupByLevelNavisworks = 1,
            GroupByLevelBoundingBox = 2,
            GroupByLevelDefault = 3,
            GroupByLevelDisable = 4,
        }
    }
}
