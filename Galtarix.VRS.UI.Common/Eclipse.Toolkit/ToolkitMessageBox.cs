// Eclipse toolkit (missing from the repo), written from its callers.
using System.Windows.Forms;

namespace Galtarix.Eclipse.Toolkit
{
	public static class ToolkitMessageBox
	{
		public static DialogResult Show(string strText)
		{
			return MessageBox.Show(strText);
		}
	}
}
