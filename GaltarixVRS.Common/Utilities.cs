// Common UI helpers of VRS (missing from the repo), written from their callers.
namespace GaltarixVRS.Utilities
{
	/// <summary>
	/// Holds this namespace, which the fragments import, until a type of it is added.
	/// </summary>
	internal static class NamespaceHolder
	{
	}
}
