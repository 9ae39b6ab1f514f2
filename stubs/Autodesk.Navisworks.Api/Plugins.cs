// Stand-in for the Navisworks host API (Autodesk.Navisworks.Api), which can't be had here:
// the plug-in base classes and attributes by which Navisworks finds and runs an add-in.
using System;

namespace Autodesk.Navisworks.Api.Plugins
{
    /// <summary>
    /// Base of every plug-in Navisworks loads.
    /// </summary>
    public abstract class Plugin
    {
    }

    /// <summary>
    /// A plug-in run from the Add-ins menu: Navisworks calls Execute when the user picks it.
    /// </summary>
    public abstract class AddInPlugin : Plugin
    {
        public abstract int Execute(params string[] parameters);
    }

    /// <summary>
    /// Names a plug-in: its name and the developer id make its id.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public sealed class PluginAttribute : Attribute
    {
        public PluginAttribute(string name, string developerId)
        {
            Name = name;
            DeveloperId = developerId;
        }

        public string Name { get; }

        public string DeveloperId { get; }

        public string DisplayName { get; set; }

        public string ToolTip { get; set; }
    }

    /// <summary>
    /// Where Navisworks shows an add-in plug-in.
    /// </summary>
    public enum AddInLocation
    {
        None,
        AddIn,
        Import,
        Export,
        Help
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public sealed class AddInPluginAttribute : Attribute
    {
        public AddInPluginAttribute(AddInLocation location)
        {
            Location = location;
        }

        public AddInLocation Location { get; }
    }
}
