namespace Galtarix.VRS.UI.Tray
{
	/// <summary>
	/// Members are numbered from zero in declaration order, so reordering them changes their
	/// values.
	/// </summary>
	public enum VivHelpTopic
	{
		/// <summary>
		/// Main help
		/// </summary>
		MainHelp,
		/// <summary>
		/// How to improve image quality
		/// </summary>
		ImageQuality,
		/// <summary>
		/// Resources
		/// </summary>
		Resources,
		/// <summary>
		/// How to configure a SCAN Sequence
		/// </summary>
		GaltarixButton
	} // VivHelpTopic
} // Galtarix.VRS.UI.Tray
