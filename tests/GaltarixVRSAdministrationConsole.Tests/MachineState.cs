using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using Galtarix.VRS.Administration.Console;
using Microsoft.Win32;

namespace GaltarixVRSAdministrationConsole.Tests
{
	/// <summary>
	/// Base of the tests that change the machine's licence store, VRS configuration and files:
	/// each test keeps a copy of them and puts it back. Also answers the modal windows a test opens.
	/// </summary>
	public abstract class MachineState : IDisposable
	{
		private static readonly Tuple<RegistryKey, string>[] sm_oKeys =
		{
			Tuple.Create(Registry.LocalMachine, @"SOFTWARE\Galtarix\ValnoRex\KLC"),
			Tuple.Create(Registry.CurrentUser, @"Software\Galtarix\Condor\1.0\Settings\VirtualReScan"),
			Tuple.Create(Registry.CurrentUser, @"Software\Galtarix\Condor\1.0\Settings\Condor"),
			Tuple.Create(Registry.CurrentUser, @"Software\Galtarix\Condor\1.0\Settings\DesktopProductivity"),
		};

		protected static readonly string sm_strCommonAppData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
		protected static readonly string sm_strActivateFile = Path.Combine(sm_strCommonAppData, "Galtarix", "VRS", "Activate.txt");
		protected static readonly string sm_strMigrationFile = Path.Combine(sm_strCommonAppData, "Galtarix", "VRS5", "MigrationInfo", "licinfo.txt");

		private readonly string[] m_strFiles = { VacApplicationSettings.GetInstance().AppProfile, sm_strActivateFile, sm_strMigrationFile };
		private readonly Dictionary<string, object>[] m_oSavedKeys;
		private readonly string[] m_strSavedFiles;
		private readonly string m_strLogFilePath = VacApplicationSettings.GetInstance().LogFilePath;

		protected MachineState()
		{
			m_oSavedKeys = sm_oKeys.Select(oKey => ReadKey(oKey.Item1, oKey.Item2)).ToArray();
			m_strSavedFiles = m_strFiles.Select(strFile => File.Exists(strFile) ? File.ReadAllText(strFile) : null).ToArray();
			foreach (Tuple<RegistryKey, string> oKey in sm_oKeys)
				oKey.Item1.DeleteSubKeyTree(oKey.Item2, false);
			foreach (string strFile in m_strFiles)
				File.Delete(strFile);
			VacApplicationSettings.GetInstance().LastUsedTab = "AboutPanel";
		}

		public virtual void Dispose()
		{
			for (int i = 0; i < sm_oKeys.Length; i++)
			{
				sm_oKeys[i].Item1.DeleteSubKeyTree(sm_oKeys[i].Item2, false);
				if (m_oSavedKeys[i] != null)
					using (RegistryKey oKey = sm_oKeys[i].Item1.CreateSubKey(sm_oKeys[i].Item2))
						foreach (KeyValuePair<string, object> oValue in m_oSavedKeys[i])
							oKey.SetValue(oValue.Key, oValue.Value);
			}
			for (int i = 0; i < m_strFiles.Length; i++)
			{
				if (m_strSavedFiles[i] == null)
					File.Delete(m_strFiles[i]);
				else
					File.WriteAllText(m_strFiles[i], m_strSavedFiles[i]);
			}
			VacApplicationSettings.GetInstance().LogFilePath = m_strLogFilePath;
		}

		private static Dictionary<string, object> ReadKey(RegistryKey oRoot, string strPath)
		{
			using (RegistryKey oKey = oRoot.OpenSubKey(strPath))
				return oKey == null ? null : oKey.GetValueNames().ToDictionary(strName => strName, strName => oKey.GetValue(strName));
		}

		/// <summary>
		/// A text of a fragment's resources.
		/// </summary>
		protected static string Text(Type oTypeOfAssembly, string strKey)
		{
			return new ResourceManager(oTypeOfAssembly.Namespace + ".Properties.Resources", oTypeOfAssembly.Assembly).GetString(strKey);
		}

		/// <summary>
		/// Runs the action; each modal window it opens is described ("caption: text" for a
		/// message box, else the title) and handed to the next answer, or closed with OK when the
		/// answers have run out. Returns the descriptions in order.
		/// </summary>
		protected static List<string> WithDialogs(Action oAction, params Action<Form>[] aAnswers)
		{
			List<string> oSeen = new List<string>();
			Queue<Action<Form>> oAnswers = new Queue<Action<Form>>(aAnswers);
			HashSet<Form> oHandled = new HashSet<Form>();
			using (Timer oTimer = new Timer { Interval = 100 })
			{
				oTimer.Tick += (sender, e) =>
				{
					Form oDialog = Application.OpenForms.Cast<Form>().LastOrDefault(oForm => oForm.Modal && oForm.Visible && !oHandled.Contains(oForm));
					if (oDialog == null)
						return;
					oHandled.Add(oDialog);
					FieldInfo oText = oDialog.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
					oSeen.Add(oText == null ? oDialog.Text : oDialog.Text + ": " + oText.GetValue(oDialog));
					// Answered from the dialog's own message loop, so the windows the answer opens are answered too.
					Action<Form> oAnswer = oAnswers.Count > 0 ? oAnswers.Dequeue() : Answer(DialogResult.OK);
					oDialog.BeginInvoke(new Action(() => oAnswer(oDialog)));
				};
				oTimer.Start();
				oAction();
			}
			return oSeen;
		}

		protected static Action<Form> Answer(DialogResult eResult)
		{
			return oDialog => oDialog.DialogResult = eResult;
		}
	}
}
