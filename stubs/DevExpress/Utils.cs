// Stand-in for the DevExpress.Utils types the fragments use (the real DevExpress library cannot be had here).
using System.Collections.Generic;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum VertAlignment
    {
        Default,
        Top,
        Center,
        Bottom
    }

    /// <summary>
    /// One line of a <see cref="SuperToolTip"/>.
    /// </summary>
    public class ToolTipItem
    {
        public string Text { get; set; }
    }

    /// <summary>
    /// A tooltip made of items; its text is the items' texts, one a line.
    /// </summary>
    public class SuperToolTip
    {
        private readonly List<ToolTipItem> m_oItems = new List<ToolTipItem>();

        public List<ToolTipItem> Items
        {
            get { return m_oItems; }
        }

        public override string ToString()
        {
            return string.Join("\n", m_oItems.ConvertAll(oItem => oItem.Text));
        }

        /// <summary>
        /// Shows a control's SuperTip when the mouse rests on it, through one shared WinForms tooltip.
        /// </summary>
        internal static void Attach(Control oControl, SuperToolTip oSuperTip)
        {
            sm_oToolTip.SetToolTip(oControl, oSuperTip == null ? null : oSuperTip.ToString());
        }

        private static readonly ToolTip sm_oToolTip = new ToolTip { ShowAlways = true };
    }
}

namespace DevExpress.Utils
{
    public enum GroupStyle
    {
        Default,
        Light,
        Card,
        Title
    }
}
