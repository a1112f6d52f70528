using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;

namespace GaltarixVRSAdministrationConsole.Tests
{
	/// <summary>
	/// Runs an action that shows modal windows and handles them from a timer: each message box is
	/// answered and its caption and text kept; any other modal window is handed to a handler,
	/// again while it stays open. The handler runs after the timer's tick, as Mono does not tick a
	/// timer again while its tick runs. Mono drops what a posted handler throws, so the first
	/// failure is kept and thrown when the action returns; after it, and for windows still open
	/// half a minute after the start, the windows are cancelled so that the action returns.
	/// </summary>
	internal static class Dialogs
	{
		private static readonly FieldInfo sm_oMessageText = typeof(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic)
			.GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);

		public static List<string> Run(Action oAction, DialogResult eAnswer, Action<Form> oHandler = null)
		{
			List<string> oMessages = new List<string>();
			HashSet<Form> oHandling = new HashSet<Form>();
			DateTime dtGiveUp = DateTime.Now.AddSeconds(30);
			Exception oError = null;
			using (System.Windows.Forms.Timer oTimer = new System.Windows.Forms.Timer { Interval = 50 })
			{
				oTimer.Tick += (sender, e) =>
				{
					Form oDialog = Application.OpenForms.Cast<Form>().LastOrDefault(oForm => oForm.Modal && oForm.Visible);
					if (oDialog == null)
						return;
					if (oError == null && DateTime.Now > dtGiveUp)
						oError = new TimeoutException(oDialog.GetType().Name + " is still open after half a minute");
					if (oError != null)
						oDialog.DialogResult = DialogResult.Cancel;
					if (oError != null || !oHandling.Add(oDialog))
						return;
					if (oDialog.GetType() == sm_oMessageText.DeclaringType)
					{
						oMessages.Add(oDialog.Text + ": " + sm_oMessageText.GetValue(oDialog));
						oDialog.DialogResult = eAnswer;
					}
					else
					{
						oDialog.BeginInvoke((Action)(() =>
						{
							try
							{
								if (oHandler == null)
									throw new InvalidOperationException(oDialog.GetType().Name + " was not expected");
								oHandler(oDialog);
							}
							catch (Exception oEx)
							{
								oError = oError ?? oEx;
							}
							oHandling.Remove(oDialog);
						}));
					}
				};
				oTimer.Start();
				oAction();
			}
			if (oError != null)
				ExceptionDispatchInfo.Capture(oError).Throw();
			return oMessages;
		}
	}
}
