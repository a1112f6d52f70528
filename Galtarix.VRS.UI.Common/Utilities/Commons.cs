// Common library of the VRS user interfaces (missing from the repo), written from its callers.
using System;
using System.Diagnostics;
using System.IO;

namespace Galtarix.VRS.UI.Common.Utilities
{
	/// <summary>
	/// Helpers shared by the VRS user interfaces.
	/// </summary>
	public static class Commons
	{
		/// <summary>
		/// Tells a host that settings changed under it, so it can bring its other views up to date.
		/// </summary>
		public delegate void SettingsUpdateDelegate();

		/// <summary>
		/// The folder of the VRS profiles: the profile files the capture settings keep and the
		/// marks of the shared ones.
		/// </summary>
		public static string ProfilesFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "VRS", "Profiles");

		/// <summary>
		/// Writes an entry to the application event log under the source.
		/// </summary>
		public static void WriteToEventLog(string strSource, string strMessage, EventLogEntryType eType)
		{
			EventLog.WriteEntry(strSource, strMessage, eType);
		}

		/// <summary>
		/// Drops the characters a file name cannot hold; null gives an empty name. The cleaned name
		/// is also left in the argument.
		/// </summary>
		public static string RemoveInvalidFileNameChars(ref string strName)
		{
			strName = string.Concat((strName ?? string.Empty).Split(Path.GetInvalidFileNameChars()));
			return strName;
		}
	}
}
