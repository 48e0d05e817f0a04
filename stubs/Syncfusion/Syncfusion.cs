// Stand-in for the Syncfusion WinForms controls (a vendor suite that can't be had here): controls
// and argument/handler types under the vendor's full names, with only the events, properties and
// argument types that the recording providers of 002 hook and read. Each control raises its event
// when its state really changes; the tree lays its visible nodes out in rows and finds the node at
// a point.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Syncfusion.ComponentModel
{
    public class SyncfusionPropertyChangedEventArgs : PropertyChangedEventArgs
    {
        public SyncfusionPropertyChangedEventArgs(string propertyName, object oldValue, object newValue) : base(propertyName) { OldValue = oldValue; NewValue = newValue; }
        public object OldValue { get; }
        public object NewValue { get; }
    }

    public delegate void SyncfusionPropertyChangedEventHandler(object sender, SyncfusionPropertyChangedEventArgs e);
}

namespace Syncfusion.Windows.Forms
{
    public class ScrollBarCustomDraw : Control
    {
        int value;
        public event EventHandler ValueChanged;

        public int Value
        {
            get => value;
            set { if (this.value != value) { this.value = value; ValueChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }
}

namespace Syncfusion.Windows.Forms.Tools
{
    public class CheckBoxAdv : Control
    {
        CheckState checkState;
        public event EventHandler CheckStateChanged;

        public CheckState CheckState
        {
            get => checkState;
            set { if (checkState != value) { checkState = value; CheckStateChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }

    /// <summary>Opening the list raises DropDown; closing it by the button raises Click.</summary>
    public class ComboBoxBase : Control
    {
        bool droppedDown;
        public event EventHandler DropDown;
        public ComboBoxStyle DropDownStyle { get; set; } = ComboBoxStyle.DropDown;

        public bool DroppedDown
        {
            get => droppedDown;
            set
            {
                if (droppedDown == value) return;
                droppedDown = value;
                if (value) DropDown?.Invoke(this, EventArgs.Empty);
                else OnClick(EventArgs.Empty);
            }
        }
    }

    public class ComboDropDown : ComboBoxBase
    {
    }

    public class TrackBarEx : Control
    {
        int value;
        public event EventHandler ValueChanged;

        public int Value
        {
            get => value;
            set { if (this.value != value) { this.value = value; ValueChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }

    public class TabPageAdvClosingEventArgs : CancelEventArgs
    {
        public TabPageAdvClosingEventArgs(TabPageAdv page) { TabPage = page; }
        public TabPageAdv TabPage { get; }
    }

    public delegate void TabPageAdvClosingEventHandler(object sender, TabPageAdvClosingEventArgs e);

    public class TabPageAdv : Control
    {
        internal TabControlAdv Owner;
        public event TabPageAdvClosingEventHandler Closing;

        /// <summary>Closes the page unless a Closing handler cancels it.</summary>
        public void Close()
        {
            var e = new TabPageAdvClosingEventArgs(this);
            Closing?.Invoke(this, e);
            if (!e.Cancel) Owner?.TabPages.Remove(this);
        }
    }

    public class TabPageAdvCollection : ArrayList
    {
        readonly TabControlAdv owner;
        internal TabPageAdvCollection(TabControlAdv owner) { this.owner = owner; }

        public int Add(TabPageAdv page)
        {
            page.Owner = owner;
            return base.Add(page);
        }

        public int IndexOf(TabPageAdv page) => base.IndexOf(page);
    }

    public class TabControlAdv : Control
    {
        public TabControlAdv() { TabPages = new TabPageAdvCollection(this); }
        public TabPageAdvCollection TabPages { get; }
    }

    public class TreeNodeAdv
    {
        internal TreeNodeAdv Parent;
        internal TreeViewAdv Tree;
        bool expanded;

        public TreeNodeAdv(string text) { Text = text; }
        public string Text { get; set; }
        public ArrayList Nodes { get; } = new ArrayList();

        public TreeNodeAdv Add(string text)
        {
            var node = new TreeNodeAdv(text) { Parent = this, Tree = Tree };
            Nodes.Add(node);
            return node;
        }

        public string FullPath => Parent == null ? Text : Parent.FullPath + Tree.PathSeparator + Text;
        public bool ShowCheckBox { get; set; }
        public bool ShowOptionButton { get; set; }
        public Control CustomControl { get; set; }
        int Level => Parent == null ? 0 : Parent.Level + 1;

        /// <summary>
        /// The node's row, indented by its level, as wide as its check box or option button and its
        /// text; empty while the node is hidden.
        /// </summary>
        public Rectangle Bounds
        {
            get
            {
                int row = Tree.VisibleNodes().IndexOf(this);
                if (row < 0) return Rectangle.Empty;
                int width = (ShowCheckBox || ShowOptionButton ? TreeViewAdv.ItemHeight : 0) + TextRenderer.MeasureText(Text, Tree.Font).Width;
                // Rows are placed from y 0 and indented only by level, at a fixed 16 pixels, with
                // no scroll offset, border or image column, so bounds and GetNodeAtPoint here do
                // not follow Syncfusion's own scrollable layout.
                return new Rectangle(Level * TreeViewAdv.Indent, row * TreeViewAdv.ItemHeight, width, TreeViewAdv.ItemHeight);
            }
        }

        /// <summary>Expanding or collapsing asks the tree first; a handler may cancel it.</summary>
        public bool Expanded
        {
            get => expanded;
            set { if (expanded != value && Tree.Allow(this, value)) expanded = value; }
        }
    }

    public class TreeViewAdvCancelableNodeEventArgs : CancelEventArgs
    {
        public TreeViewAdvCancelableNodeEventArgs(TreeNodeAdv node) { Node = node; }
        public TreeNodeAdv Node { get; }
    }

    public delegate void TreeViewAdvCancelableNodeEventHandler(object sender, TreeViewAdvCancelableNodeEventArgs e);

    public class TreeViewAdv : Control
    {
        public const int ItemHeight = 16, Indent = 16;
        public string PathSeparator { get; set; } = "\\";
        public ArrayList Nodes { get; } = new ArrayList();
        public event TreeViewAdvCancelableNodeEventHandler BeforeExpand, BeforeCollapse;

        public TreeNodeAdv Add(string text)
        {
            var node = new TreeNodeAdv(text) { Tree = this };
            Nodes.Add(node);
            return node;
        }

        /// <summary>The nodes shown, top to bottom: the top nodes and the children of expanded nodes.</summary>
        internal List<TreeNodeAdv> VisibleNodes()
        {
            var rows = new List<TreeNodeAdv>();
            void Add(ArrayList nodes)
            {
                foreach (TreeNodeAdv n in nodes)
                {
                    rows.Add(n);
                    if (n.Expanded) Add(n.Nodes);
                }
            }
            Add(Nodes);
            return rows;
        }

        /// <summary>The node of the row at y, where its bounds hold the point.</summary>
        public TreeNodeAdv GetNodeAtPoint(int x, int y)
        {
            List<TreeNodeAdv> rows = VisibleNodes();
            int row = y / ItemHeight;
            return y >= 0 && row < rows.Count && rows[row].Bounds.Contains(x, y) ? rows[row] : null;
        }

        internal bool Allow(TreeNodeAdv node, bool expand)
        {
            var e = new TreeViewAdvCancelableNodeEventArgs(node);
            (expand ? BeforeExpand : BeforeCollapse)?.Invoke(this, e);
            return !e.Cancel;
        }
    }
}

namespace Syncfusion.Windows.Forms.Tools.XPMenus
{
    using Syncfusion.ComponentModel;

    public class BarItem
    {
        bool isChecked;
        public string Text { get; set; }
        public event SyncfusionPropertyChangedEventHandler PropertyChanged;

        public bool Checked
        {
            get => isChecked;
            set
            {
                if (isChecked == value) return;
                isChecked = value;
                PropertyChanged?.Invoke(this, new SyncfusionPropertyChangedEventArgs("Checked", !value, value));
            }
        }
    }

    public class DropDownBarItem : BarItem
    {
    }

    public class Bar
    {
        public ArrayList Items { get; } = new ArrayList();
    }

    public class XPToolBar : Control
    {
        public Bar Bar { get; } = new Bar();
    }
}
