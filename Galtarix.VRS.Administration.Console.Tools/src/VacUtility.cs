using System;
using System.Linq;
using System.Text;
using System.Threading;
using System.IO;

namespace Galtarix.VRS.Administration.Console
{
	public class VacUtility
	{
		/// <summary>
		/// This is the nesting depth of AdminLogMethodEnter calls. Each level adds two spaces
		/// before the logged text.
		/// </summary>
		private static int sm_nIndent = 0;

		/// <summary>
		/// Private constructor
		/// </summary>
		private VacUtility()
		{
		}

		/// <summary>
		/// This method determines if the Admin Console is already running by opening the Galtarix VRS Administration Console Mutex.
		/// </summary>
		/// <returns></returns>
		public static bool IsAdminConsoleInRunningMode()
		{
			// Only checks whether a mutex with this name exists. It is never waited on or owned,
			// and errors other than "cannot be opened" propagate.
			var strMutexName = "GaltarixVRSAdministrationConsole";

			bool bInRunningMode = false;
			bool bUnOpened = false;

			// Try to open the Mutex name.
			Mutex oMutex = null;
			try
			{
				oMutex = Mutex.OpenExisting(strMutexName);

			}

			catch (WaitHandleCannotBeOpenedException)
			{
				// The mutex does not exist.
				bUnOpened = true;
			}

			// If the mutex could not be opened, the console is not running.
			if (bUnOpened == true)
			{
				return false;
			}

			if (oMutex != null)
			{
				using (oMutex)
				{
					// The mutex exists.
					bInRunningMode = true;
				}
			}

			return bInRunningMode;
		}
        
		/// <summary>
		/// Call this method when entering a method to append a message to the log.
		/// </summary>
		/// <param name="strMethodName"></param>
		/// <returns></returns>
		public static bool AdminLogMethodEnter(string strMethodName)
		{
			// The enter line is written before the depth increases, so it lines up with the
			// matching exit line.
			bool bIsLogged = AdminLog("-> {0}", strMethodName);

			// Indent
			sm_nIndent++;

			return bIsLogged;
		}

		/// <summary>
		/// Call this method when leaving a method to append a message to the log.
		/// </summary>
		/// <param name="strMethodName"></param>
		/// <returns></returns>
		public static bool AdminLogMethodExit(string strMethodName)
		{
			// Outdent
			if (sm_nIndent > 0)
				sm_nIndent--;

			// The depth is decreased before writing and never goes below 0, so an unmatched exit
			// logs at depth 0.
			return AdminLog("<- {0}", strMethodName);
		}
 
		public static bool AdminLog(string strFormat, string strArg)
		{
			// Wrapping the argument in an explicit array selects the object[] overload instead of
			// calling this method again.
			return AdminLog(strFormat, new object[] { strArg });
		}

		public static bool AdminLog(string strFormat, string strArg1, string strArg2)
		{
			return AdminLog(strFormat, new object[] { strArg1, strArg2 });
		}

		/// <summary>
		/// Add a log message to the file.
		/// </summary>
		/// <param name="strFormat"></param>
		/// <param name="oArgs"></param>
		/// <returns></returns>
		public static bool AdminLog(string strFormat, params object[] oArgs)
		{
			// Logging is opt-in: nothing is written unless this file already exists, and it is
			// never created here.
			String strFileName = "c:\\Temp\\AdminLog.txt";
			try
			{
				// There probably are more efficient methods but our log is not going to be large.
				if (File.Exists(strFileName))
				{
					/// Build the log entry.
					/// Start with indent.
					StringBuilder oBuilder = new StringBuilder();
					for (int i = 0; i < sm_nIndent; i++)
					{
						oBuilder.Append("  ");
					}
					// Followed by the line itself.
					if (strFormat != null)
					{
						// A null format writes nothing, and format or I/O errors are swallowed.
						// All of these return false.
						string strInfo1 = string.Format(strFormat, oArgs);
						// Timestamp, indent and text are joined with no separator. At depth 1, "->
						// Load" becomes "<date time>  -> Load".
						string strInfo2 = string.Format("{0}{1}{2}", DateTime.Now.ToString("G"), oBuilder.ToString(), strInfo1);

						// Open the file for append, write the content and close it.
						using (StreamWriter writer = new StreamWriter(strFileName, true, System.Text.Encoding.UTF8))
						{
							writer.WriteLine(strInfo2);
							writer.Flush();
						}
						return true;
					}
				}
			}
			catch
			{
			}

			return false;
		}
	}
}
