// Namespaces the files import but hold no type of their own.
namespace ZenlaVia.Core.UI { }
namespace ZenlaVia.Core.Model.Lanriria { }
namespace ZenlaVia.Core.Model.ModelFile { }
namespace ZenlaVia.Core.Utils.Classes { }
