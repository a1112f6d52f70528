// Common library of the VRS user interfaces (missing from the repo), written from its callers.
namespace Galtarix.VRS.UI.Common.Utilities
{
	/// <summary>
	/// How VRS is installed on this machine: on its own, as a workstation, as the server of shared
	/// elements and licences, as a client of such a server, or over a full Capture installation.
	/// </summary>
	public enum InstallationType
	{
		Standalone,
		Workstation,
		Server,
		Client,
		KCFull
	}
}
