// Stand-in for Autodesk Revit's RevitAPI (host program, not available here): the types and members
// the RenreVia Revit add-in calls, settable so that a host (examples/RevitHost) can build what Revit hands in.
using System;
using System.Collections.Generic;

namespace Autodesk.Revit.Attributes
{
    public enum TransactionMode { Manual, ReadOnly }

    [AttributeUsage(AttributeTargets.Class)]
    public class TransactionAttribute : Attribute
    {
        public TransactionAttribute(TransactionMode mode) { Mode = mode; }
        public TransactionMode Mode { get; }
    }
}

namespace Autodesk.Revit.DB
{
    public class ElementId : IEquatable<ElementId>
    {
        public ElementId(int id) { IntegerValue = id; }
        public int IntegerValue { get; }
        public bool Equals(ElementId other) => other != null && other.IntegerValue == IntegerValue;
        public override bool Equals(object obj) => Equals(obj as ElementId);
        public override int GetHashCode() => IntegerValue;
        public override string ToString() => IntegerValue.ToString();
    }

    public class Element
    {
        public ElementId Id { get; set; }
        public string Name { get; set; }
    }

    public class ElementSet : List<Element> { }

    public class View : Element { }

    public class Family : Element
    {
        public ISet<ElementId> FamilySymbolIds { get; set; } = new HashSet<ElementId>();
        public ISet<ElementId> GetFamilySymbolIds() => FamilySymbolIds;
    }

    public class Document
    {
        public string Title { get; set; }
        public string PathName { get; set; }
    }
}
