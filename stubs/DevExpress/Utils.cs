// Stand-in for the DevExpress.Utils types the fragments use (the real DevExpress library cannot be had here).
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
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

    public enum WordWrap
    {
        Default,
        Wrap,
        NoWrap
    }

    public enum ToolTipType
    {
        Default,
        Standard,
        SuperTip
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
            sm_oSuperTips.Remove(oControl);
            if (oSuperTip != null)
                sm_oSuperTips.Add(oControl, oSuperTip);
            sm_oToolTip.SetToolTip(oControl, oSuperTip == null ? null : oSuperTip.ToString());
        }

        /// <summary>
        /// The SuperTip attached to a control, or null.
        /// </summary>
        internal static SuperToolTip Of(Control oControl)
        {
            SuperToolTip oSuperTip;
            sm_oSuperTips.TryGetValue(oControl, out oSuperTip);
            return oSuperTip;
        }

        private static readonly ToolTip sm_oToolTip = new ToolTip { ShowAlways = true };
        private static readonly ConditionalWeakTable<Control, SuperToolTip> sm_oSuperTips = new ConditionalWeakTable<Control, SuperToolTip>();
    }

    /// <summary>
    /// What ToolTipController.ShowHint shows, where, and after how many milliseconds.
    /// </summary>
    public class ToolTipControlInfo
    {
        public ToolTipType ToolTipType { get; set; }

        public SuperToolTip SuperTip { get; set; }

        public Point ToolTipPosition { get; set; }

        /// <summary>
        /// Identifies the hint: showing the same object again keeps the open hint.
        /// </summary>
        public object Object { get; set; }

        public int Interval { get; set; }
    }

    /// <summary>
    /// Shows hints on request, at a screen position, in the active window.
    /// </summary>
    public class ToolTipController : Component
    {
        private readonly ToolTip m_oToolTip = new ToolTip();
        private readonly Timer m_oTimer = new Timer();
        private ToolTipControlInfo m_oInfo;
        private Form m_oShownOn;

        public ToolTipController()
        {
            m_oTimer.Tick += (sender, e) => Show();
        }

        public ToolTipController(IContainer oContainer) : this()
        {
            oContainer.Add(this);
        }

        public bool Rounded { get; set; }

        public ToolTipType ToolTipType { get; set; }

        /// <summary>
        /// Shows the hint after its interval, unless the same hint is already shown or pending.
        /// </summary>
        public void ShowHint(ToolTipControlInfo oInfo)
        {
            if (m_oInfo != null && Equals(m_oInfo.Object, oInfo.Object))
                return;
            HideHint();
            m_oInfo = oInfo;
            m_oTimer.Interval = System.Math.Max(1, oInfo.Interval);
            m_oTimer.Start();
        }

        public void HideHint()
        {
            m_oTimer.Stop();
            m_oInfo = null;
            if (m_oShownOn != null)
                m_oToolTip.Hide(m_oShownOn);
            m_oShownOn = null;
        }

        private void Show()
        {
            m_oTimer.Stop();
            m_oShownOn = Form.ActiveForm;
            if (m_oShownOn == null || m_oInfo.SuperTip == null)
                return;
            Point oAt = m_oShownOn.PointToClient(m_oInfo.ToolTipPosition);
            m_oToolTip.Show(m_oInfo.SuperTip.ToString(), m_oShownOn, oAt.X, oAt.Y + 20);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_oTimer.Dispose();
                m_oToolTip.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}

namespace DevExpress.Utils.Controls
{
    /// <summary>
    /// Holds this namespace, which the fragments import without using a type of it.
    /// </summary>
    internal static class NamespaceHolder
    {
    }
}
