// Stand-in for the DevExpress tree list (the real DevExpress library cannot be had here): a WinForms
// TreeView whose nodes keep their values by column field name and show the first column's value.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraTreeList.ViewInfo;

namespace DevExpress.XtraTreeList
{
    /// <summary>
    /// Imitates a DevExpress tree list on a WinForms TreeView: nodes keep values by field name, but
    /// only the first column's value is shown, as the node's text, and the TreeView's own text sort
    /// stands in for column sorting.
    /// </summary>
    public enum LineStyle
    {
        None,
        Percent50
    }

    public enum HitInfoType
    {
        None,
        Cell
    }

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(TreeListNode oNode)
        {
            Node = oNode;
        }

        public TreeListNode Node { get; private set; }
    }

    public delegate void NodeEventHandler(object sender, NodeEventArgs e);

    /// <summary>
    /// Drawing of a node's text; Handled keeps the tree list from drawing it.
    /// </summary>
    public class CustomDrawNodeCellEventArgs : EventArgs
    {
        internal CustomDrawNodeCellEventArgs(TreeListNode oNode, Graphics oGraphics, Rectangle oBounds)
        {
            Node = oNode;
            Graphics = oGraphics;
            Bounds = oBounds;
            CellText = oNode.Text;
            EditViewInfo = new EditViewInfo(oBounds);
        }

        public TreeListNode Node { get; private set; }

        public Graphics Graphics { get; private set; }

        public Rectangle Bounds { get; private set; }

        public string CellText { get; private set; }

        public EditViewInfo EditViewInfo { get; private set; }

        public bool Handled { get; set; }
    }

    public delegate void CustomDrawNodeCellEventHandler(object sender, CustomDrawNodeCellEventArgs e);

    public class TreeListOptionsBehavior
    {
        /// <summary>
        /// Only stored: nodes in this stub cannot be edited in place, whereas the DevExpress
        /// setting turns cell editors on.
        /// </summary>
        public bool Editable { get; set; }
    }

    /// <summary>
    /// The view options; of these the tree shows only its lines.
    /// </summary>
    public class TreeListOptionsView
    {
        private readonly TreeView m_oOwner;

        internal TreeListOptionsView(TreeView oOwner)
        {
            m_oOwner = oOwner;
        }

        /// <summary>
        /// These three flags are only stored; DevExpress shows or hides column headers, grid lines
        /// and the row indicator by them, while this tree shows none of those.
        /// </summary>
        public bool ShowColumns { get; set; }

        public bool ShowHorzLines { get; set; }

        public bool ShowIndicator { get; set; }

        public bool ShowVertLines { get; set; }

        public LineStyle TreeLineStyle
        {
            get { return m_oOwner.ShowLines ? LineStyle.Percent50 : LineStyle.None; }
            set { m_oOwner.ShowLines = value != LineStyle.None; }
        }
    }

    /// <summary>
    /// The selected nodes: the focused one.
    /// </summary>
    public class TreeListSelection
    {
        private readonly TreeList m_oOwner;

        internal TreeListSelection(TreeList oOwner)
        {
            m_oOwner = oOwner;
        }

        public int Count
        {
            // DevExpress counts every selected node when multiple selection is on; this stub
            // counts only the focused node, so the result is always 0 or 1.
            get { return m_oOwner.FocusedNode == null ? 0 : 1; }
        }
    }

    public class TreeListHitInfo
    {
        public HitInfoType HitInfoType { get; internal set; }

        public TreeListNode Node { get; internal set; }

        public TreeListColumn Column { get; internal set; }
    }

    public class TreeList : TreeView, ISupportInitialize
    {
        private ToolTipController m_oToolTipController;

        public TreeList()
        {
            Columns = new TreeListColumnCollection(this);
            OptionsBehavior = new TreeListOptionsBehavior();
            OptionsView = new TreeListOptionsView(this);
            Selection = new TreeListSelection(this);
            HideSelection = false;
            DrawMode = TreeViewDrawMode.OwnerDrawText;
        }

        public TreeListColumnCollection Columns { get; private set; }

        public TreeListOptionsBehavior OptionsBehavior { get; private set; }

        public TreeListOptionsView OptionsView { get; private set; }

        public TreeListSelection Selection { get; private set; }

        /// <summary>
        /// The images the nodes' image indexes pick from.
        /// </summary>
        public ImageList SelectImageList
        {
            get { return ImageList; }
            set { ImageList = value; }
        }

        public ToolTipController ToolTipController
        {
            get { return m_oToolTipController; }
            set { m_oToolTipController = ToolTipController.Attach(this, value); }
        }

        public event NodeEventHandler AfterFocusNode;

        public event CustomDrawNodeCellEventHandler CustomDrawNodeCell;

        public new TreeListNodes Nodes
        {
            get { return new TreeListNodes(base.Nodes); }
        }

        public TreeListNode FocusedNode
        {
            get { return (TreeListNode)SelectedNode; }
            set { SelectedNode = value; }
        }

        public void SetFocusedNode(TreeListNode oNode)
        {
            FocusedNode = oNode;
        }

        /// <summary>
        /// Adds a node under the parent, or at the top; the first node of a tree without a
        /// focused node takes the focus.
        /// </summary>
        public TreeListNode AppendNode(object oNodeData, TreeListNode oParentNode, object oTag)
        {
            // The node data argument is ignored here, whereas DevExpress fills the new node's
            // cells from it, so values must be set afterwards with SetValue.
            TreeListNode oNode = new TreeListNode { Tag = oTag };
            (oParentNode == null ? base.Nodes : oParentNode.TreeNodes).Add(oNode);
            if (FocusedNode == null)
            {
                FocusedNode = oNode;
            }
            return oNode;
        }

        public void ClearNodes()
        {
            base.Nodes.Clear();
        }

        /// <summary>
        /// The first node, depth first, whose value of the field equals the value.
        /// </summary>
        public TreeListNode FindNodeByFieldValue(string strFieldName, object oValue)
        {
            return Nodes.SelectMany(oNode => oNode.WithDescendants()).FirstOrDefault(oNode => Equals(oNode.GetValue(strFieldName), oValue));
        }

        public TreeListHitInfo CalcHitInfo(Point oPoint)
        {
            TreeListNode oNode = (TreeListNode)GetNodeAt(oPoint);
            bool bOnCell = oNode != null && oNode.Bounds.Contains(oPoint);
            // Column is always the first column here, whatever column the point is over, unlike
            // DevExpress.
            return new TreeListHitInfo { HitInfoType = bOnCell ? HitInfoType.Cell : HitInfoType.None, Node = bOnCell ? oNode : null, Column = Columns.FirstOrDefault() };
        }

        /// <summary>
        /// Keeps the nodes in the order of a sorted column's values.
        /// </summary>
        internal void SortNodes()
        {
            if (Columns.Any(oColumn => oColumn.SortOrder != SortOrder.None))
            {
                // TreeView sorts by node text in ascending order, so a descending column sorts
                // ascending here, and only the first column's value counts, unlike DevExpress.
                Sorted = true;
                Sort();
            }
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            if (AfterFocusNode != null)
                AfterFocusNode(this, new NodeEventArgs((TreeListNode)e.Node));
        }

        protected override void OnDrawNode(DrawTreeNodeEventArgs e)
        {
            CustomDrawNodeCellEventArgs oArgs = new CustomDrawNodeCellEventArgs((TreeListNode)e.Node, e.Graphics, e.Bounds);
            if (CustomDrawNodeCell != null)
                CustomDrawNodeCell(this, oArgs);
            e.DrawDefault = !oArgs.Handled;
            base.OnDrawNode(e);
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public class TreeListColumn
    {
        private SortOrder m_eSortOrder;

        public string FieldName { get; set; }

        public string Name { get; set; }

        internal TreeList TreeList { get; set; }

        public SortOrder SortOrder
        {
            get { return m_eSortOrder; }
            set { m_eSortOrder = value; TreeList.SortNodes(); }
        }
    }

    public class TreeListColumnCollection : IEnumerable<TreeListColumn>
    {
        private readonly TreeList m_oOwner;
        private readonly List<TreeListColumn> m_oColumns = new List<TreeListColumn>();

        internal TreeListColumnCollection(TreeList oOwner)
        {
            m_oOwner = oOwner;
        }

        /// <summary>
        /// The column of the field.
        /// </summary>
        public TreeListColumn this[string strFieldName]
        {
            get { return m_oColumns.FirstOrDefault(oColumn => oColumn.FieldName == strFieldName); }
        }

        public void AddRange(TreeListColumn[] aoColumns)
        {
            foreach (TreeListColumn oColumn in aoColumns)
            {
                oColumn.TreeList = m_oOwner;
                m_oColumns.Add(oColumn);
            }
        }

        public IEnumerator<TreeListColumn> GetEnumerator()
        {
            return m_oColumns.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    public class TreeListNode : TreeNode
    {
        private readonly Dictionary<string, object> m_oValues = new Dictionary<string, object>();

        public object GetValue(string strFieldName)
        {
            object oValue;
            return m_oValues.TryGetValue(strFieldName, out oValue) ? oValue : null;
        }

        /// <summary>
        /// Sets the field's value; the first column's value is the node's text.
        /// </summary>
        public void SetValue(string strFieldName, object oValue)
        {
            m_oValues[strFieldName] = oValue;
            TreeList oTreeList = (TreeList)TreeView;
            if (oTreeList.Columns.First().FieldName == strFieldName)
            {
                Text = Convert.ToString(oValue);
                oTreeList.SortNodes();
            }
        }

        /// <summary>
        /// The image while the node is focused.
        /// </summary>
        public int SelectImageIndex
        {
            get { return SelectedImageIndex; }
            set { SelectedImageIndex = value; }
        }

        public bool Expanded
        {
            get { return IsExpanded; }
            set { if (value) Expand(); else Collapse(); }
        }

        public TreeListNode ParentNode
        {
            get { return (TreeListNode)Parent; }
        }

        public new TreeListNodes Nodes
        {
            get { return new TreeListNodes(base.Nodes); }
        }

        internal TreeNodeCollection TreeNodes
        {
            get { return base.Nodes; }
        }

        internal IEnumerable<TreeListNode> WithDescendants()
        {
            return new[] { this }.Concat(Nodes.SelectMany(oNode => oNode.WithDescendants()));
        }
    }

    public class TreeListNodes : IEnumerable<TreeListNode>
    {
        private readonly TreeNodeCollection m_oNodes;

        internal TreeListNodes(TreeNodeCollection oNodes)
        {
            m_oNodes = oNodes;
        }

        public int Count
        {
            get { return m_oNodes.Count; }
        }

        public TreeListNode this[int nIndex]
        {
            get { return (TreeListNode)m_oNodes[nIndex]; }
        }

        public void Remove(TreeListNode oNode)
        {
            m_oNodes.Remove(oNode);
        }

        public IEnumerator<TreeListNode> GetEnumerator()
        {
            return m_oNodes.Cast<TreeListNode>().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}

namespace DevExpress.XtraTreeList.ViewInfo
{
    /// <summary>
    /// Where a cell's content is drawn.
    /// </summary>
    public class EditViewInfo
    {
        internal EditViewInfo(Rectangle oContentRect)
        {
            ContentRect = oContentRect;
        }

        public Rectangle ContentRect { get; private set; }
    }

    public class TreeListCellToolTipInfo
    {
        public TreeListCellToolTipInfo(TreeListNode oNode, TreeListColumn oColumn, object oObject)
        {
            Node = oNode;
            Column = oColumn;
            Object = oObject;
        }

        public TreeListNode Node { get; private set; }

        public TreeListColumn Column { get; private set; }

        public object Object { get; private set; }
    }
}
