using System;
using System.Windows.Forms;
using Galtarix.VRS.UI.Tray;

namespace VrsTray
{
	/// <summary>
	/// Does what the VRS scan runtime does with the tray: shows the icon, updates its tooltip and
	/// raises an alert; after the given seconds (default 30) it removes the tray again.
	/// </summary>
	public static class Program
	{
		[STAThread]
		public static void Main(string[] args)
		{
			Application.EnableVisualStyles();
			VrsTrayManager oTray = VrsTrayManager.Instance;
			oTray.ShowVrsTray();
			oTray.UpdateVrsTrayTooltip("Scanning with profile Default", oTray.ProductName, VrsTrayBalloonTipIconType.Info);
			oTray.ShowAlert(oTray.ProductName, "The scanner reports a paper jam. Clear it to go on scanning.");

			Timer oTimer = new Timer { Interval = 1000 * (args.Length > 0 ? int.Parse(args[0]) : 30) };
			oTimer.Tick += (sender, e) =>
			{
				oTimer.Stop();
				oTray.Dispose();
				Application.ExitThread();
			};
			oTimer.Start();
			Application.Run();
		}
	}
}
