using System.Runtime.CompilerServices;

// Global is internal and nothing in this fragment calls it; the tests reach it.
[assembly: InternalsVisibleTo("CaptureAdministration.Tests")]

// The Reporting assembly's interfaces are not in this fragment, and Global uses none of them.
namespace Galtarix.Capture.Reporting.Interfaces { internal static class NamespacePlaceholder { } }
