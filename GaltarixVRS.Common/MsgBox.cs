// Common UI helpers of VRS (missing from the repo), written from their callers.
using System.Windows.Forms;

namespace GaltarixVRS.Common
{
	/// <summary>
	/// The message boxes of the VRS programs: the kind of message sets the icon and the buttons.
	/// </summary>
	public static class MsgBox
	{
		public static void ShowInformation(IWin32Window owner, string strText, string strCaption)
		{
			MessageBox.Show(owner, strText, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		public static void ShowInformation(string strText, string strCaption)
		{
			ShowInformation(null, strText, strCaption);
		}

		public static void ShowWarning(IWin32Window owner, string strText, string strCaption)
		{
			MessageBox.Show(owner, strText, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

		public static void ShowWarning(string strText, string strCaption)
		{
			ShowWarning(null, strText, strCaption);
		}

		public static void ShowError(IWin32Window owner, string strText, string strCaption)
		{
			MessageBox.Show(owner, strText, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		public static void ShowError(string strText, string strCaption)
		{
			ShowError(null, strText, strCaption);
		}

		/// <summary>
		/// A warning the user confirms with OK or declines with Cancel.
		/// </summary>
		public static DialogResult ShowWarningWithCancel(IWin32Window owner, string strText, string strCaption)
		{
			return MessageBox.Show(owner, strText, strCaption, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);
		}

		/// <summary>
		/// A question answered with Yes or No.
		/// </summary>
		public static DialogResult AskQuestion(IWin32Window owner, string strText, string strCaption, MessageBoxDefaultButton eDefaultButton)
		{
			return MessageBox.Show(owner, strText, strCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, eDefaultButton);
		}

		public static DialogResult AskQuestion(string strText, string strCaption, MessageBoxDefaultButton eDefaultButton)
		{
			return AskQuestion(null, strText, strCaption, eDefaultButton);
		}
	}
}
