/*
 * Holds the logged-in user entity; Clone returns a copy whose Bdip is never null, using a new
 * empty entity when none is set.
 */
using System;
using RenreVia.BimEngine.Revit.Core.Model;

namespace RenreVia.BimEngine.Revit.Config
{
    /// <summary>
    /// 插件配置：当前登录用户
    /// </summary>
    [Serializable]
    public class AppConfig
    {
        public RenreViaEntity Bdip { get; set; }

        public AppConfig Clone()
        {
            return new AppConfig()
            {
                Bdip = Bdip == null ? new RenreViaEntity() : Bdip.Clone()
            };
        }
    }
}
