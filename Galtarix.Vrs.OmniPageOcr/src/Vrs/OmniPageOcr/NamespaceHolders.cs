// The dialogs import these namespaces of the VRS utility libraries and use nothing of them; each
// holds one type so that the imports resolve.
namespace GaltarixVRS.Utilities
{
    internal static class NamespaceHolder
    {
    }
}

namespace Galtarix.Vrs.Utilities
{
    internal static class NamespaceHolder
    {
    }
}
