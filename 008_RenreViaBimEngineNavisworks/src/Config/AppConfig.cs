/*
 * Holds the application settings as a serializable pair: local settings and a RenreViaEntity named
 * Bdip. It can produce a copy of both.
 */
using System;
using RenreVia.BimEngine.Navisworks.Core.Model;

namespace RenreVia.BimEngine.Navisworks.Config
{
    [Serializable]
    public class AppConfig
    {
        public AppLocalConfig Local { get; set; }
        public AppConfig()
        {
            Local = new AppLocalConfig();
        }
        /// <summary>
        /// In the copy, a null member is replaced with a fresh default instead of being cloned.
        /// </summary>
        public AppConfig Clone()
        {
            return new AppConfig()
            {
                Local = Local == null ? new AppLocalConfig() : Local.Clone(),
                Bdip = Bdip == null ? new RenreViaEntity() : Bdip.Clone()
            };
        }

        public RenreViaEntity Bdip { get; set; }
    }
}
