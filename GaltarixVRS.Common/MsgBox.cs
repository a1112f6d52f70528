// Common UI helpers of VRS (missing from the repo), written from their callers.
using System.Windows.Forms;

namespace GaltarixVRS.Common
{
	/// <summary>
	/// The message boxes of the VRS user interfaces, each with its icon.
	/// </summary>
	public static class MsgBox
	{
		public static void ShowWarning(IWin32Window oOwner, string strText, string strCaption)
		{
			MessageBox.Show(oOwner, strText, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
		}

		public static void ShowError(IWin32Window oOwner, string strText, string strCaption)
		{
			MessageBox.Show(oOwner, strText, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		public static void ShowInformation(IWin32Window oOwner, string strText, string strCaption)
		{
			MessageBox.Show(oOwner, strText, strCaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		/// <summary>
		/// Asks a Yes/No question; the answer is Yes or No.
		/// </summary>
		public static DialogResult AskQuestion(IWin32Window oOwner, string strText, string strCaption, MessageBoxDefaultButton eDefaultButton)
		{
			return MessageBox.Show(oOwner, strText, strCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, eDefaultButton);
		}
	}
}
