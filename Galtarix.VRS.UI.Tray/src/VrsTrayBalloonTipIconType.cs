namespace Galtarix.VRS.UI.Tray
{
	/// <summary>
	/// The icon of the tray's balloon tip; the values are those of ToolTipIcon.
	/// </summary>
	public enum VrsTrayBalloonTipIconType
	{
		None = 0,
		Info = 1,
		Warning = 2,
		Error = 3
	}
}
