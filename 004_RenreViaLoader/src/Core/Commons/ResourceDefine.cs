/*
 * Two status brushes, white and red, built once from RGB values and shared.
 */
using System.Windows.Media;

namespace RenreViaLoader.Core.Commons
{
    // 负责管理 资源定义
    public class ResourceDefine
    {
        public static Brush 状态_白色 = new SolidColorBrush(Color.FromRgb(255, 255, 255));
        public static Brush 状态_红色 = new SolidColorBrush(Color.FromRgb(255, 0, 0));
    }
}
