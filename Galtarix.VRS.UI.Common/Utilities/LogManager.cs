// Common library of the VRS user interfaces (missing from the repo), written from its callers.
using System;
using System.Diagnostics;
using System.IO;

namespace Galtarix.VRS.UI.Common.Utilities
{
	/// <summary>
	/// The application log: one line a message, appended to LogFile, or to the trace output while
	/// no log file is set.
	/// </summary>
	public class LogManager
	{
		private static LogManager sm_oInstance;

		private static readonly object sm_oLock = new object();

		public static LogManager GetInstance()
		{
			lock (sm_oLock)
			{
				if (sm_oInstance == null)
				{
					sm_oInstance = new LogManager();
				}

				return sm_oInstance;
			}
		}

		private LogManager()
		{
		}

		/// <summary>
		/// Full path of the log file; its folder is created on the first message.
		/// </summary>
		public string LogFile { get; set; }

		public void Log(object oSource, string strMessage)
		{
			string strSource = oSource as string ?? (oSource == null ? string.Empty : oSource.GetType().Name);
			string strLine = string.Format("{0:G} {1}: {2}", DateTime.Now, strSource, strMessage);
			lock (sm_oLock)
			{
				if (string.IsNullOrEmpty(LogFile))
				{
					Trace.WriteLine(strLine);
					return;
				}

				Directory.CreateDirectory(Path.GetDirectoryName(LogFile));
				File.AppendAllText(LogFile, strLine + Environment.NewLine);
			}
		}
	}
}
