// Common UI helpers of VRS (missing from the repo), written from their callers.
using System.Reflection;
using System.Windows.Forms;
using DevExpress.Utils;

namespace GaltarixVRS.Common
{
	public static class TooltipHelper
	{
		/// <summary>
		/// Gives a control a SuperTip holding the text, shown when the mouse rests on it. Every
		/// editor and button that has a SuperTip property takes it; other controls are left as they are.
		/// </summary>
		public static void SetSuperTip(this Control oControl, string strText)
		{
			SuperToolTip oSuperTip = new SuperToolTip();
			oSuperTip.Items.Add(new ToolTipItem { Text = strText });
			PropertyInfo oProperty = oControl.GetType().GetProperty("SuperTip", typeof(SuperToolTip));
			if (oProperty != null)
			{
				oProperty.SetValue(oControl, oSuperTip, null);
			}
		}
	}
}
