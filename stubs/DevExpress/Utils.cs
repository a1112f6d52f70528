// Stand-in for the DevExpress.Utils types the fragments use (the real DevExpress library cannot be had here).
using System;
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

    public enum GroupStyle
    {
        Default,
        Light,
        Card,
        Title
    }

    /// <summary>
    /// What a tooltip shows: its text, or its SuperTip's, for an object under the mouse.
    /// </summary>
    public class ToolTipControlInfo
    {
        private string m_strText;

        public ToolTipControlInfo()
        {
        }

        public ToolTipControlInfo(object oObject, string strText)
        {
            Object = oObject;
            m_strText = strText;
        }

        public object Object { get; set; }

        public ToolTipType ToolTipType { get; set; }

        public SuperToolTip SuperTip { get; set; }

        /// <summary>
        /// The screen position of the tip.
        /// </summary>
        public Point ToolTipPosition { get; set; }

        public int Interval { get; set; }

        public string Text
        {
            get { return m_strText ?? (SuperTip == null ? string.Empty : SuperTip.ToString()); }
        }
    }

    public class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public ToolTipControllerGetActiveObjectInfoEventArgs(Control oControl, Point oPosition)
        {
            SelectedControl = oControl;
            ControlMousePosition = oPosition;
        }

        public Control SelectedControl { get; private set; }

        public Point ControlMousePosition { get; private set; }

        public ToolTipControlInfo Info { get; set; }
    }

    public delegate void ToolTipControllerGetActiveObjectInfoEventHandler(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e);

    /// <summary>
    /// Shows tips on the controls attached to it (the tree lists that name it; other controls show
    /// their SuperTips themselves): while the mouse moves over one, GetActiveObjectInfo is asked for
    /// the object under it, whose tip shows until another object or none is there. ShowHint shows
    /// a tip on the active window.
    /// </summary>
    public class ToolTipController : Component
    {
        private readonly ToolTip m_oToolTip = new ToolTip { ShowAlways = true };
        private Control m_oShownOn;
        private object m_oShownObject;

        public ToolTipController()
        {
        }

        public ToolTipController(IContainer oContainer)
        {
            oContainer.Add(this);
        }

        public bool Rounded { get; set; }

        public ToolTipType ToolTipType { get; set; }

        public event ToolTipControllerGetActiveObjectInfoEventHandler GetActiveObjectInfo;

        /// <summary>
        /// Watches the mouse over the control; gives back the controller for the control to keep.
        /// </summary>
        internal static ToolTipController Attach(Control oControl, ToolTipController oController)
        {
            if (oController != null)
            {
                oControl.MouseMove += (sender, e) => oController.OnMouseMove(oControl, e.Location);
                oControl.MouseLeave += (sender, e) => oController.HideHint();
            }
            return oController;
        }

        private void OnMouseMove(Control oControl, Point oPosition)
        {
            ToolTipControllerGetActiveObjectInfoEventArgs oArgs = new ToolTipControllerGetActiveObjectInfoEventArgs(oControl, oPosition);
            if (GetActiveObjectInfo != null)
                GetActiveObjectInfo(this, oArgs);
            if (oArgs.Info == null)
                HideHint();
            else
                Show(oControl, oArgs.Info.Text, oArgs.Info.Text, oPosition);
        }

        public void ShowHint(ToolTipControlInfo oInfo)
        {
            Form oForm = Form.ActiveForm;
            if (oForm != null)
                Show(oForm, oInfo.Object, oInfo.Text, oForm.PointToClient(oInfo.ToolTipPosition));
        }

        public void HideHint()
        {
            if (m_oShownOn != null)
                m_oToolTip.Hide(m_oShownOn);
            m_oShownOn = null;
            m_oShownObject = null;
        }

        private void Show(Control oControl, object oObject, string strText, Point oPosition)
        {
            if (oControl == m_oShownOn && Equals(oObject, m_oShownObject))
                return;
            HideHint();
            m_oShownOn = oControl;
            m_oShownObject = oObject;
            m_oToolTip.Show(strText, oControl, oPosition.X + 16, oPosition.Y + 16);
        }
    }

    /// <summary>
    /// The images of an ImageCollection, as the designer stores them.
    /// </summary>
    public class ImageCollectionStreamer
    {
    }

    /// <summary>
    /// Kept for the designer code; the fragments draw from their ImageLists.
    /// </summary>
    public class ImageCollection : Component, ISupportInitialize
    {
        public ImageCollection(IContainer oContainer)
        {
            oContainer.Add(this);
        }

        public ImageCollectionStreamer ImageStream { get; set; }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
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
