// Namespaces the files import that hold nothing they use (older names of the console's libraries
// and of this one's folders).
namespace GaltarixVRS.Utilities { }
namespace GaltarixVRS.AdminConsoleTools { }
namespace AdminConsoleTools { }
namespace Galtarix.VRS.Administration.Console.Licensing.Forms { }
namespace Galtarix.VRS.Administration.Console.Licensing.Panels { }
