/*
 * Provides one shared tray manager that owns a VrsTrayForm and passes tray requests on to it.
 * GetInstance creates the instance under a lock on first use. The constructor reads license
 * feature data to choose the product name used for the form's first tooltip texts. Show, hide,
 * tooltip, theme and alert calls go straight to the form. Dispose exits the form and clears the
 * shared instance, so a later GetInstance builds a fresh manager with a new form.
 */
using GaltarixVRS.Common.UI;
using GaltarixVRS.ImageResources;
using System;
using System.Security.Permissions;

namespace Galtarix.VRS.UI.Tray
{
	/// <summary>
	/// The VrsTrayManager is used as an interface for the VrsTray-class.
	/// </summary>
	public class VrsTrayManager : IDisposable
	{
		private const string GaltarixVRS = "Galtarix VRS";
		private const string GaltarixVRSElite = "Galtarix VRS Elite";
		#region private fields

		/// <summary>
		/// The shared instance; it is null before first use and again after Dispose(true).
		/// </summary>
		static private VrsTrayManager _instance = null;
		private VrsTrayForm _vrsTrayForm;
		private bool _disposed;

		static object sm_oLock = new object();
		static int m_nCnt = 0;

		#endregion

		#region public static methods
		/// <summary>
		/// Gets a singleton instance of the <see cref="VrsTrayManager"/>.
		/// </summary>
		/// <returns></returns>
		public static VrsTrayManager GetInstance()
		{

			// The lock means only one manager is created even when several threads call at the
			// same time.
			lock (sm_oLock)
			{
				if (_instance == null)
				{
					_instance = new VrsTrayManager();
				}

				System.Diagnostics.Debug.WriteLine("Number of Instances in VrsTrayManager: " + m_nCnt.ToString() + " Thread-ID: " + System.Threading.Thread.CurrentThread.ManagedThreadId.ToString());

				return _instance;
			}
		}

		/// <summary>
		/// Gets a singleton instance of the <see cref="VrsTrayManager"/>.
		/// </summary>
		/// <returns></returns>
		public static VrsTrayManager Instance
		{
			get
			{
				return VrsTrayManager.GetInstance();
			}
		}
		#endregion

		#region public string ProductName
		/// <summary>
		/// Starts as the Elite name; the constructor overwrites it from the license data.
		/// </summary>
		public string ProductName = GaltarixVRSElite;
		#endregion

		#region constructor
		private VrsTrayManager()
		{
			Galtarix.VRS.Administration.Console.Licensing.LicenseState oLicenseState = new Galtarix.VRS.Administration.Console.Licensing.LicenseState();
			Galtarix.VRS.UI.Common.Utilities.InstallationType eInstallationType = Galtarix.VRS.UI.Common.Utilities.Commons.GetInstallationType();
			string[] aFeatures = oLicenseState.GetAboutBoxData(eInstallationType, Galtarix.Eclipse.Toolkit.ToolkitManager.CondorSettings);
			// A null or empty sixth feature entry keeps the Elite name, and any other value gives
			// the plain name; e.g. aFeatures[5] = "" gives "Galtarix VRS Elite". An array with
			// fewer than six entries throws IndexOutOfRangeException here.
			ProductName = string.IsNullOrEmpty(aFeatures[5]) ? GaltarixVRSElite : VrsTrayManager.GaltarixVRS;
			// The product name fills the form's first three string arguments, with an Info balloon
			// icon.
			_vrsTrayForm = new VrsTrayForm(ProductName, ProductName, ProductName, VrsTrayBalloonTipIconType.Info);
			_instance = this;
			_disposed = false;
			return;
		}
		#endregion constructor

		#region destructor
		~VrsTrayManager() {
			Dispose(false);
		}
		#endregion destructor

		public void ShowVrsTray()
		{
			_vrsTrayForm.AddToTray();
		}

		public void HideVrsTray()
		{
			_vrsTrayForm.RemoveFromTray();
		}

		public void UpdateVrsTrayTooltip(string tooltip, string tooltipTitle, VrsTrayBalloonTipIconType icon)
		{
			_vrsTrayForm.UpdateTooltip(tooltip, tooltipTitle, icon);
		}

		/// <summary>
		/// Sets the Themes-Skin for the <see cref="VrsTrayForm"/>
		/// </summary>
		/// <param name="skinName">the name of the skin.</param>
		public void SetThemes(string skinName)
		{
			this._vrsTrayForm.SetThemes(skinName);
		}

		/// <summary>
		/// Shows the alert the specified title.
		/// </summary>
		/// <param name="title">The title.</param>
		/// <param name="message">The message.</param>
		public void ShowAlert(string title, string message)
		{
			this._vrsTrayForm.ShowAlert(title, message);
		}

		#region public void Dispose()
		public void Dispose() {
			Dispose(true);
		}
		#endregion Dispose

		#region event methods

		#region private method Dispose(bool disposing)
		private void Dispose(bool disposing)
		{
			// The flag makes repeated Dispose calls do nothing.
			if (!_disposed)
			{
				// Only an explicit Dispose exits the form and releases the shared instance; the
				// finalizer path just sets the flag.
				if (disposing)
				{
					_vrsTrayForm.Exit();
					// Clearing it lets the next GetInstance create a new manager.
					_instance = null;
				}
				_disposed = true;
			}
		}
		#endregion
		#endregion event methods

	} // VrsTrayManager
} // Galtarix.VRS.UI.Tray
