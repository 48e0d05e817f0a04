// Stand-in for the DevExpress WinForms controls (a vendor suite that can't be had here): WinForms
// controls and argument/handler types under the vendor's full names, with only the events and
// properties that the recording providers of 001 hook and read, and the XtraTreeList TreeList that
// 018's test editor shows. Each control raises its event when its state really changes.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace DevExpress.XtraEditors.Controls
{
    public enum PopupCloseMode { Normal, Cancel, Immediate, ButtonClick, CloseUpKey }

    public class CloseUpEventArgs : EventArgs
    {
        public CloseUpEventArgs(object value, PopupCloseMode closeMode) { Value = value; CloseMode = closeMode; }
        public object Value { get; }
        public PopupCloseMode CloseMode { get; }
    }

    public delegate void CloseUpEventHandler(object sender, CloseUpEventArgs e);

    public class ItemCheckEventArgs : EventArgs
    {
        public ItemCheckEventArgs(int index, CheckState state) { Index = index; State = state; }
        public int Index { get; }
        public CheckState State { get; }
    }

    public delegate void ItemCheckEventHandler(object sender, ItemCheckEventArgs e);
}

namespace DevExpress.XtraEditors
{
    using DevExpress.XtraEditors.Controls;

    public class CheckEdit : Control
    {
        CheckState checkState;
        public event EventHandler CheckStateChanged;

        public CheckState CheckState
        {
            get => checkState;
            set { if (checkState != value) { checkState = value; CheckStateChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }

    public class CheckedListBoxControl : Control
    {
        public readonly List<object> Items = new List<object>();
        readonly Dictionary<int, CheckState> states = new Dictionary<int, CheckState>();
        public event ItemCheckEventHandler ItemCheck;

        public CheckState GetItemCheckState(int index) => states.TryGetValue(index, out CheckState s) ? s : CheckState.Unchecked;

        public void SetItemCheckState(int index, CheckState state)
        {
            if (GetItemCheckState(index) == state) return;
            states[index] = state;
            ItemCheck?.Invoke(this, new ItemCheckEventArgs(index, state));
        }
    }

    public class PopupBaseEdit : Control
    {
        public bool IsPopupOpen { get; private set; }
        public event EventHandler Popup;
        public event CloseUpEventHandler CloseUp;

        public void ShowPopup()
        {
            if (IsPopupOpen) return;
            IsPopupOpen = true;
            Popup?.Invoke(this, EventArgs.Empty);
        }

        public void ClosePopup(PopupCloseMode closeMode)
        {
            if (!IsPopupOpen) return;
            IsPopupOpen = false;
            CloseUp?.Invoke(this, new CloseUpEventArgs(Text, closeMode));
        }
    }

    public class DateEdit : PopupBaseEdit
    {
        DateTime dateTime;
        public event EventHandler DateTimeChanged;

        public DateTime DateTime
        {
            get => dateTime;
            set { if (dateTime != value) { dateTime = value; DateTimeChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }

    public class SpinEdit : Control
    {
        decimal value;
        public event EventHandler ValueChanged;

        public decimal Value
        {
            get => value;
            set { if (this.value != value) { this.value = value; ValueChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }

    public class TimeEdit : Control
    {
        DateTime time;
        public event EventHandler EditValueChanged;

        public DateTime Time
        {
            get => time;
            set { if (time != value) { time = value; EditValueChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }

    public class TrackBarControl : Control
    {
        int value;
        public event EventHandler EditValueChanged;

        public int Value
        {
            get => value;
            set { if (this.value != value) { this.value = value; EditValueChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }

    public class ScrollBarBase : Control
    {
        int value;
        public event ScrollEventHandler Scroll;

        public int Value
        {
            get => value;
            set
            {
                if (this.value == value) return;
                int old = this.value;
                this.value = value;
                Scroll?.Invoke(this, new ScrollEventArgs(ScrollEventType.ThumbPosition, old, value));
            }
        }
    }
}

namespace DevExpress.XtraNavBar
{
    public enum NavPaneState { Expanded, Collapsed }

    public class NavPaneOptions
    {
        readonly NavBarControl owner;
        NavPaneState state;
        internal NavPaneOptions(NavBarControl owner) { this.owner = owner; }

        public NavPaneState NavPaneState
        {
            get => state;
            set { if (state != value) { state = value; owner.OnNavPaneStateChanged(); } }
        }
    }

    public class NavBarGroup
    {
        internal NavBarControl Owner;
        bool expanded;
        public NavBarGroup(string caption) { Caption = caption; }
        public string Caption { get; set; }

        public bool Expanded
        {
            get => expanded;
            set { if (expanded != value) { expanded = value; Owner?.OnGroupExpandedChanged(this); } }
        }
    }

    public class NavBarGroupEventArgs : EventArgs
    {
        public NavBarGroupEventArgs(NavBarGroup group) { Group = group; }
        public NavBarGroup Group { get; }
    }

    public delegate void NavBarGroupEventHandler(object sender, NavBarGroupEventArgs e);

    public class NavBarControl : Control
    {
        NavBarGroup activeGroup;
        public NavBarControl() { OptionsNavPane = new NavPaneOptions(this); }

        public List<NavBarGroup> Groups { get; } = new List<NavBarGroup>();
        public NavPaneOptions OptionsNavPane { get; }
        public event NavBarGroupEventHandler ActiveGroupChanged, GroupExpanded, GroupCollapsed;
        public event EventHandler NavPaneStateChanged;

        public NavBarGroup Add(string caption)
        {
            var group = new NavBarGroup(caption) { Owner = this };
            Groups.Add(group);
            return group;
        }

        public NavBarGroup ActiveGroup
        {
            get => activeGroup;
            set { if (activeGroup != value) { activeGroup = value; ActiveGroupChanged?.Invoke(this, new NavBarGroupEventArgs(value)); } }
        }

        internal void OnGroupExpandedChanged(NavBarGroup group) =>
            (group.Expanded ? GroupExpanded : GroupCollapsed)?.Invoke(this, new NavBarGroupEventArgs(group));

        internal void OnNavPaneStateChanged() => NavPaneStateChanged?.Invoke(this, EventArgs.Empty);
    }
}

namespace DevExpress.XtraTab
{
    public class XtraTabPage : Control
    {
    }

    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }

    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    public class XtraTabControl : Control
    {
        XtraTabPage selected;
        public List<XtraTabPage> TabPages { get; } = new List<XtraTabPage>();
        public event TabPageChangedEventHandler SelectedPageChanged;

        public XtraTabPage SelectedTabPage
        {
            get => selected;
            set
            {
                if (selected == value) return;
                XtraTabPage previous = selected;
                selected = value;
                SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(previous, value));
            }
        }
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    public class TreeListNode
    {
        internal TreeList Owner;
        bool expanded;
        readonly Dictionary<int, object> values = new Dictionary<int, object>();
        public List<TreeListNode> Nodes { get; } = new List<TreeListNode>();
        public TreeListNode ParentNode { get; internal set; }
        public int Id { get; internal set; }
        public object Tag { get; set; }
        public int Level => ParentNode == null ? 0 : ParentNode.Level + 1;

        public void SetValue(int columnIndex, object value) => values[columnIndex] = value;
        public object GetValue(int columnIndex) => values.TryGetValue(columnIndex, out object value) ? value : null;

        /// <summary>Expanding or collapsing asks the tree list first; a handler may refuse.</summary>
        public bool Expanded
        {
            get => expanded;
            set { if (expanded != value && Owner.Allow(this, value)) { expanded = value; Owner.Invalidate(); } }
        }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    [Flags]
    public enum ColumnOptions { CanMoved = 1, CanResized = 2, CanSorted = 4, CanFiltered = 8, ShowInCustomizationForm = 16 }

    public class TreeListColumn
    {
        public string Caption { get; set; }
        public string FieldName { get; set; }
        public string Name { get; set; }
        public ColumnOptions Options { get; set; }
        public int VisibleIndex { get; set; }
    }
}

namespace DevExpress.XtraTreeList
{
    using System.Drawing;
    using System.Linq;
    using DevExpress.XtraTreeList.Columns;
    using DevExpress.XtraTreeList.Nodes;

    public class BeforeExpandEventArgs : EventArgs
    {
        public BeforeExpandEventArgs(TreeListNode node) { Node = node; }
        public TreeListNode Node { get; }
        public bool CanExpand { get; set; } = true;
    }

    public delegate void BeforeExpandEventHandler(object sender, BeforeExpandEventArgs e);

    public class BeforeCollapseEventArgs : EventArgs
    {
        public BeforeCollapseEventArgs(TreeListNode node) { Node = node; }
        public TreeListNode Node { get; }
        public bool CanCollapse { get; set; } = true;
    }

    public delegate void BeforeCollapseEventHandler(object sender, BeforeCollapseEventArgs e);

    public class GetStateImageEventArgs : EventArgs
    {
        public GetStateImageEventArgs(TreeListNode node) { Node = node; }
        public TreeListNode Node { get; }
        public int NodeImageIndex { get; set; } = -1;
    }

    public delegate void GetStateImageEventHandler(object sender, GetStateImageEventArgs e);

    public enum HitInfoType { None, Cell, StateImage, Button }

    public class TreeListHitInfo
    {
        internal TreeListHitInfo(HitInfoType type, TreeListNode node) { HitInfoType = type; Node = node; }
        public HitInfoType HitInfoType { get; }
        public TreeListNode Node { get; }
    }

    /// <summary>
    /// A tree of rows: a row a visible node, its level indented, then its state image and the
    /// values of its columns.
    /// </summary>
    public class TreeList : Control, System.ComponentModel.ISupportInitialize
    {
        public const int RowHeight = 18, Indent = 18, StateImageWidth = 16;
        readonly List<TreeListNode> all = new List<TreeListNode>();
        int updates;
        public List<TreeListNode> Nodes { get; } = new List<TreeListNode>();
        public List<TreeListColumn> Columns { get; } = new List<TreeListColumn>();
        public ImageList StateImageList { get; set; }
        public TreeListNode FocusedNode { get; set; }
        public event BeforeExpandEventHandler BeforeExpand;
        public event BeforeCollapseEventHandler BeforeCollapse;
        public event GetStateImageEventHandler GetStateImage;

        public TreeList() { DoubleBuffered = true; }

        public void BeginInit() => BeginUpdate();
        public void EndInit() => EndUpdate();
        public void BeginUpdate() => updates++;
        public void EndUpdate() { if (--updates == 0) Invalidate(); }
        public void BeginUnboundLoad() => BeginUpdate();
        public void EndUnboundLoad() => EndUpdate();

        /// <summary>Adds a node under the node with the parent's id (-1: at the top).</summary>
        public TreeListNode AppendNode(object nodeData, int parentNodeId)
        {
            // nodeData is ignored in this stub, unlike DevExpress, whose AppendNode fills the new
            // node's cells from it. Here cells are set afterwards with SetValue.
            var node = new TreeListNode { Owner = this, Id = all.Count, ParentNode = parentNodeId >= 0 ? all[parentNodeId] : null };
            all.Add(node);
            (node.ParentNode != null ? node.ParentNode.Nodes : Nodes).Add(node);
            if (FocusedNode == null) FocusedNode = node;
            return node;
        }

        internal bool Allow(TreeListNode node, bool expand)
        {
            if (expand)
            {
                var e = new BeforeExpandEventArgs(node);
                BeforeExpand?.Invoke(this, e);
                return e.CanExpand;
            }
            var c = new BeforeCollapseEventArgs(node);
            BeforeCollapse?.Invoke(this, c);
            return c.CanCollapse;
        }

        /// <summary>The rows shown: the top nodes and the children of expanded nodes.</summary>
        public List<TreeListNode> VisibleNodes()
        {
            var rows = new List<TreeListNode>();
            void Add(IEnumerable<TreeListNode> nodes)
            {
                foreach (TreeListNode n in nodes)
                {
                    rows.Add(n);
                    if (n.Expanded) Add(n.Nodes);
                }
            }
            Add(Nodes);
            return rows;
        }

        /// <summary>Asks the GetStateImage handlers for the node's state image.</summary>
        public int GetStateImageIndex(TreeListNode node)
        {
            var e = new GetStateImageEventArgs(node);
            GetStateImage?.Invoke(this, e);
            return e.NodeImageIndex;
        }

        public TreeListHitInfo GetHitInfo(Point point)
        {
            List<TreeListNode> rows = VisibleNodes();
            int row = point.Y / RowHeight;
            if (point.Y < 0 || row >= rows.Count) return new TreeListHitInfo(HitInfoType.None, null);
            TreeListNode node = rows[row];
            int imageLeft = node.Level * Indent + Indent;
            if (point.X >= imageLeft && point.X < imageLeft + StateImageWidth) return new TreeListHitInfo(HitInfoType.StateImage, node);
            return new TreeListHitInfo(point.X < imageLeft ? HitInfoType.Button : HitInfoType.Cell, node);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            TreeListHitInfo hit = GetHitInfo(e.Location);
            if (hit.Node != null)
            {
                FocusedNode = hit.Node;
                if (hit.HitInfoType == HitInfoType.Button) hit.Node.Expanded = !hit.Node.Expanded;
            }
            base.OnMouseDown(e);
            Invalidate();
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (updates > 0) return;
            List<TreeListNode> rows = VisibleNodes();
            for (int i = 0; i < rows.Count; i++)
            {
                TreeListNode node = rows[i];
                int y = i * RowHeight, x = node.Level * Indent;
                if (node.Nodes.Count > 0) e.Graphics.DrawString(node.Expanded ? "-" : "+", Font, Brushes.Black, x + 4, y + 2);
                int image = GetStateImageIndex(node);
                if (StateImageList != null && image >= 0 && image < StateImageList.Images.Count)
                    e.Graphics.DrawImage(StateImageList.Images[image], x + Indent, y + 1);
                string text = string.Join("    ", Columns.OrderBy(c => c.VisibleIndex).Select((c, index) => Convert.ToString(node.GetValue(index))));
                e.Graphics.DrawString(text, Font, node == FocusedNode ? Brushes.Blue : Brushes.Black, x + Indent + StateImageWidth + 4, y + 2);
            }
        }
    }
}
