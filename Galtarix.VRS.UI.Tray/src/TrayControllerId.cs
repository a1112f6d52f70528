namespace Galtarix.VRS.UI.Tray
{
	/// <summary>
	/// TrayControllerId defines the names for the individual controllers.
	/// </summary>
	/// <threadsafety static="true" instance="true" />
	internal enum TrayControllerId
	{
		/// <summary>
		/// Tray Manager
		/// </summary>
		TrayManager = 0,
		/// <summary>
		/// Active Profile results for TrayIcon processing
		/// </summary>
		ActiveProfile = 1,
		/// <summary>
		/// Automatic Profiling state results for TrayIcon processing
		/// </summary>
		AutoProfiling = 2,
		/// <summary>
		/// Preview state results for TrayIcon processing
		/// </summary>
		DisplayPreview = 3,
		/// <summary>
		/// QC Mode state results for TrayIcon processing
		/// </summary>
		QcStopMode = 4,
		/// <summary>
		/// Automatic Resolve state results for TrayIcon processing
		/// </summary>
		VrsAutoResolve = 5,
		/// <summary>
		/// List of Profiles results for TrayIcon processing
		/// </summary>
		VrsProfiles = 6,

	}

}
