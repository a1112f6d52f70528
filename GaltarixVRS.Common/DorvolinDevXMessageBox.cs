// Common UI helpers of VRS (missing from the repo), written from their callers.
using System.Collections.Generic;
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace GaltarixVRS.Common
{
	public enum MsgBoxIconType
	{
		None,
		Error,
		Information
	}

	/// <summary>
	/// A modal message box with the given buttons and icon.
	/// </summary>
	public class DorvolinDevXMessageBox
	{
		private readonly string m_strText;
		private readonly string m_strCaption;
		private readonly List<DialogResult> m_oButtons;
		private readonly MsgBoxIconType m_eIcon;

		public DorvolinDevXMessageBox(string strText, string strCaption, DialogResult[] arrButtons)
			: this(strText, strCaption, arrButtons, MsgBoxIconType.None)
		{
		}

		public DorvolinDevXMessageBox(string strText, string strCaption, DialogResult[] arrButtons, MsgBoxIconType eIcon)
		{
			m_strText = strText;
			m_strCaption = strCaption;
			m_oButtons = new List<DialogResult>(arrButtons);
			m_eIcon = eIcon;
		}

		/// <summary>
		/// Shows the box over the owner and returns the button clicked.
		/// </summary>
		public DialogResult Show(IWin32Window owner)
		{
			MessageBoxIcon eIcon = (m_eIcon == MsgBoxIconType.Error) ? MessageBoxIcon.Error
				: (m_eIcon == MsgBoxIconType.Information) ? MessageBoxIcon.Information : MessageBoxIcon.None;
			return XtraMessageBox.Show(owner, m_strText, m_strCaption, GetButtons(), eIcon);
		}

		private MessageBoxButtons GetButtons()
		{
			if (m_oButtons.Contains(DialogResult.Yes))
				return m_oButtons.Contains(DialogResult.Cancel) ? MessageBoxButtons.YesNoCancel : MessageBoxButtons.YesNo;
			if (m_oButtons.Contains(DialogResult.Retry))
				return m_oButtons.Contains(DialogResult.Abort) ? MessageBoxButtons.AbortRetryIgnore : MessageBoxButtons.RetryCancel;
			return m_oButtons.Contains(DialogResult.Cancel) ? MessageBoxButtons.OKCancel : MessageBoxButtons.OK;
		}
	}
}
