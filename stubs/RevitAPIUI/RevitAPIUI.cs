// Stand-in for Autodesk Revit's RevitAPIUI (host program, not available here): the types and members
// the RenreVia Revit add-in calls, settable so that a host (examples/RevitHost) can build what Revit hands in.
using System.Collections.Generic;
using Autodesk.Revit.DB;

namespace Autodesk.Revit.UI
{
    public enum Result { Failed = -1, Succeeded = 0, Cancelled = 1 }

    public interface IExternalCommand
    {
        Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements);
    }

    public interface IExternalApplication
    {
        Result OnStartup(UIControlledApplication application);
        Result OnShutdown(UIControlledApplication application);
    }

    public class ExternalCommandData
    {
        public UIApplication Application { get; set; }
    }

    public class UIApplication
    {
        public UIDocument ActiveUIDocument { get; set; }
    }

    public class UIDocument
    {
        public Document Document { get; set; }
        public View ActiveView { get; set; }
        public Selection.Selection Selection { get; set; } = new Selection.Selection();
    }

    /// <summary>The ribbon as the host keeps it: tabs, their panels, and each panel's buttons.</summary>
    public class UIControlledApplication
    {
        public Dictionary<string, List<RibbonPanel>> Tabs { get; } = new Dictionary<string, List<RibbonPanel>>();

        public void CreateRibbonTab(string tabName)
        {
            Tabs.Add(tabName, new List<RibbonPanel>());
        }

        public RibbonPanel CreateRibbonPanel(string tabName, string panelName)
        {
            var panel = new RibbonPanel { Name = panelName };
            // Unlike Revit, which throws ArgumentException when the named tab does not exist, this
            // stub throws KeyNotFoundException from the dictionary lookup.
            Tabs[tabName].Add(panel);
            return panel;
        }
    }

    public class RibbonPanel
    {
        public string Name { get; set; }
        public List<RibbonItem> Items { get; } = new List<RibbonItem>();

        public RibbonItem AddItem(RibbonItemData itemData)
        {
            // Only PushButtonData is accepted: any other item data throws InvalidCastException
            // here, while Revit's AddItem also builds pulldown, split and other kinds of buttons.
            var button = new PushButton { Name = itemData.Name, ItemText = itemData.Text, Data = (PushButtonData)itemData };
            Items.Add(button);
            return button;
        }
    }

    public abstract class RibbonItemData
    {
        public string Name { get; set; }
        public string Text { get; set; }
    }

    public class PushButtonData : RibbonItemData
    {
        public PushButtonData(string name, string text, string assemblyName, string className)
        {
            Name = name; Text = text; AssemblyName = assemblyName; ClassName = className;
        }
        public string AssemblyName { get; set; }
        public string ClassName { get; set; }
    }

    public abstract class RibbonItem
    {
        public string Name { get; set; }
        public string ItemText { get; set; }
    }

    public class PushButton : RibbonItem
    {
        public PushButtonData Data { get; set; }
    }
}

namespace Autodesk.Revit.UI.Selection
{
    public class Selection
    {
        public ICollection<ElementId> ElementIds { get; set; } = new List<ElementId>();
        public ICollection<ElementId> GetElementIds() => ElementIds;
    }
}
