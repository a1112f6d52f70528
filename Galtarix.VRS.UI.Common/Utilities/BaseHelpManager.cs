// Common library of the VRS user interfaces (missing from the repo), written from its callers.
using System;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

namespace Galtarix.VRS.UI.Common.Utilities
{
	/// <summary>
	/// Shows the help pages of an application. Derived classes name the help application and map
	/// their help ids to pages below it: &lt;help root&gt;/&lt;application&gt;/&lt;page&gt;, the help
	/// root being the Help folder beside the program.
	/// </summary>
	public abstract class BaseHelpManager
	{
		protected abstract string GetHelpAppName();

		protected abstract string GetHelpFileUri(object helpID, out string strContextID);

		/// <summary>
		/// Opens the page for the help id in the system's viewer; a missing page or a failed start
		/// is logged.
		/// </summary>
		public void ShowHelp(object helpID, IWin32Window owner)
		{
			string strContextID;
			string strPage = GetHelpFileUri(helpID, out strContextID);
			string strPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help", GetHelpAppName(), strPage);
			if (!File.Exists(strPath))
			{
				LogManager.GetInstance().Log(this, string.Format("Help page {0} (context {1}) not found at {2}", strPage, strContextID, strPath));
				return;
			}

			try
			{
				Process.Start(strPath);
			}
			catch (Exception oEx)
			{
				LogManager.GetInstance().Log(this, string.Format("Help page {0} could not be opened: {1}", strPath, oEx.Message));
			}
		}
	}
}
