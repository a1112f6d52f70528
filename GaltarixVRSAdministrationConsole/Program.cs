/*
 * Starts the administration console: sets up WinForms rendering, then runs the main window until
 * it closes.
 */
using System;
using System.Windows.Forms;

namespace Galtarix.VRS.Administration.Console
{
	public static class Program
	{
		[STAThread]
		public static void Main()
		{
			Application.EnableVisualStyles();
			Application.SetCompatibleTextRenderingDefault(false);
			Application.Run(new AdminConsoleForm());
		}
	}
}
