// Common library of the VRS user interfaces (missing from the repo), written from its callers.
using System;
using System.Drawing;
using System.IO;
using Galtarix.Eclipse.Toolkit;

namespace Galtarix.VRS.UI.Common.Utilities
{
	/// <summary>
	/// Settings of an application, kept in its profile file below the shared application data
	/// folder. The base holds the main window's size and quick access toolbar; derived classes add
	/// their own values to Serialize, Deserialize and CopyFields, and load and save the profile.
	/// </summary>
	public abstract class BaseApplicationSettings
	{
		protected string m_strCommonAppData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
		protected string m_strApplicationDataPath;
		protected string m_strApplicationImagesPath;
		protected string m_strAppProfile;

		public Size Size { get; set; }

		public string QuickAccessToolbar { get; set; }

		public string QuickAccessToolbarLocation { get; set; }

		/// <summary>
		/// True while the values are the defaults rather than read from the profile.
		/// </summary>
		public bool IsDefaultSettings { get; set; }

		/// <summary>
		/// The profile file the settings are kept in.
		/// </summary>
		public string AppProfile
		{
			get { return m_strAppProfile; }
		}

		public abstract int ClassVersion { get; }

		public abstract void LoadSettings();

		public abstract void SaveSettings();

		protected void CreateDirectory(string strPath)
		{
			Directory.CreateDirectory(strPath);
		}

		protected virtual void CopyFields(BaseApplicationSettings oAppSettings)
		{
			Size = oAppSettings.Size;
			QuickAccessToolbar = oAppSettings.QuickAccessToolbar;
			QuickAccessToolbarLocation = oAppSettings.QuickAccessToolbarLocation;
		}

		public virtual void Serialize(Serializer serializer)
		{
			serializer.Write("Size", Size);
			serializer.Write("QuickAccessToolbar", QuickAccessToolbar);
			serializer.Write("QuickAccessToolbarLocation", QuickAccessToolbarLocation);
		}

		public virtual void Deserialize(Deserializer deserializer, int classVersion)
		{
			Size = deserializer.Read<Size>("Size");
			QuickAccessToolbar = deserializer.Read<string>("QuickAccessToolbar");
			QuickAccessToolbarLocation = deserializer.Read<string>("QuickAccessToolbarLocation");
		}
	}
}
