// Namespaces the files import but hold no type of their own.
namespace RenreVia.BimEngine.Navisworks.Log { }
