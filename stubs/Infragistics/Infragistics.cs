// Stand-in for the Infragistics WinForms controls (a vendor suite that can't be had here):
// controls and argument/handler types under the vendor's full names, with only the events,
// properties and argument types that the WinForms recording providers of 021 hook and read. Each
// control raises its event when its state really changes.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win
{
    /// <summary>
    /// Groups, rows, tabs and nodes keep a back reference to the control that made them, as do
    /// editor buttons passed to AddButton, and their state changes go through that control, which
    /// raises the event; an item must come from AddButton, Add or AddRow before its state changes,
    /// since otherwise that reference is null and the change throws NullReferenceException. Editor
    /// buttons pass a string key to UltraTextEditor.Raise, which picks the event by that key and
    /// casts the arguments to the type the handler takes. For the cancelable steps (button
    /// drop-down, group expand, collapse and selection) the new state is kept only when no handler
    /// set Cancel. Buttons that close up, rows, nodes and tabs store their new state before raising
    /// the event, so a handler reads the changed value.
    /// </summary>
    public enum SpinButtonItem { PreviousItem, NextItem, PreviousPage, NextPage, First, Last }
}

namespace Infragistics.Win.Misc
{
    public class UltraButton : Button
    {
    }

    public class UltraDropDownButton : Button
    {
        public bool IsDroppedDown { get; private set; }
        public event CancelEventHandler DroppingDown;
        public event EventHandler ClosedUp;

        /// <summary>Drops the button's list down unless a DroppingDown handler cancels it.</summary>
        public void DropDown()
        {
            if (IsDroppedDown) return;
            var e = new CancelEventArgs();
            DroppingDown?.Invoke(this, e);
            IsDroppedDown = !e.Cancel;
        }

        public void CloseUp()
        {
            if (!IsDroppedDown) return;
            IsDroppedDown = false;
            ClosedUp?.Invoke(this, EventArgs.Empty);
        }
    }
}

namespace Infragistics.Win.UltraWinEditors
{
    public class EditorButtonEventArgs : EventArgs
    {
        public EditorButtonEventArgs(EditorButtonBase button) { Button = button; }
        public EditorButtonBase Button { get; }
    }

    public delegate void EditorButtonEventHandler(object sender, EditorButtonEventArgs e);

    public class BeforeEditorButtonDropDownEventArgs : EditorButtonEventArgs
    {
        public BeforeEditorButtonDropDownEventArgs(EditorButtonBase button) : base(button) { }
        public bool Cancel { get; set; }
    }

    public delegate void BeforeEditorButtonDropDownEventHandler(object sender, BeforeEditorButtonDropDownEventArgs e);

    public class SpinButtonClickEventArgs : EditorButtonEventArgs
    {
        public SpinButtonClickEventArgs(EditorButtonBase button, Infragistics.Win.SpinButtonItem buttonType) : base(button) { ButtonType = buttonType; }
        public Infragistics.Win.SpinButtonItem ButtonType { get; }
    }

    public delegate void SpinButtonClickEventHandler(object sender, SpinButtonClickEventArgs e);

    public abstract class EditorButtonBase
    {
        internal UltraTextEditor Owner;
    }

    public class EditorButton : EditorButtonBase
    {
        public void PerformClick() => Owner.Raise("Click", new EditorButtonEventArgs(this));
    }

    public class StateEditorButton : EditorButtonBase
    {
        CheckState checkState;

        public CheckState CheckState
        {
            get => checkState;
            set { if (checkState != value) { checkState = value; Owner.Raise("CheckStateChanged", new EditorButtonEventArgs(this)); } }
        }
    }

    public class DropDownEditorButton : EditorButtonBase
    {
        public bool IsDroppedDown { get; private set; }

        public void DropDown()
        {
            if (IsDroppedDown) return;
            var e = new BeforeEditorButtonDropDownEventArgs(this);
            Owner.Raise("DropDown", e);
            IsDroppedDown = !e.Cancel;
        }

        public void CloseUp()
        {
            if (!IsDroppedDown) return;
            IsDroppedDown = false;
            Owner.Raise("CloseUp", new EditorButtonEventArgs(this));
        }
    }

    public class SpinEditorButton : EditorButtonBase
    {
        public void Spin(Infragistics.Win.SpinButtonItem item) => Owner.Raise("Spin", new SpinButtonClickEventArgs(this, item));
    }

    /// <summary>A text editor with the buttons on its right.</summary>
    public class UltraTextEditor : Control
    {
        public event EditorButtonEventHandler AfterEditorButtonCheckStateChanged;
        public event EditorButtonEventHandler AfterEditorButtonCloseUp;
        public event EditorButtonEventHandler EditorButtonClick;
        public event BeforeEditorButtonDropDownEventHandler BeforeEditorButtonDropDown;
        public event SpinButtonClickEventHandler EditorSpinButtonClick;

        public T AddButton<T>(T button) where T : EditorButtonBase
        {
            button.Owner = this;
            return button;
        }

        internal void Raise(string what, EditorButtonEventArgs e)
        {
            switch (what)
            {
                case "Click": EditorButtonClick?.Invoke(this, e); break;
                case "CheckStateChanged": AfterEditorButtonCheckStateChanged?.Invoke(this, e); break;
                case "DropDown": BeforeEditorButtonDropDown?.Invoke(this, (BeforeEditorButtonDropDownEventArgs)e); break;
                case "CloseUp": AfterEditorButtonCloseUp?.Invoke(this, e); break;
                case "Spin": EditorSpinButtonClick?.Invoke(this, (SpinButtonClickEventArgs)e); break;
            }
        }
    }
}

namespace Infragistics.Win.UltraWinExplorerBar
{
    public class UltraExplorerBarGroup
    {
        internal UltraExplorerBar Owner;
        bool expanded;
        public string Text { get; set; }

        /// <summary>Expanding or collapsing asks the bar first; a handler may cancel it.</summary>
        public bool Expanded
        {
            get => expanded;
            set { if (expanded != value && Owner.Allow(value ? "Expanding" : "Collapsing", this)) expanded = value; }
        }
    }

    public class CancelableGroupEventArgs : CancelEventArgs
    {
        public CancelableGroupEventArgs(UltraExplorerBarGroup group) { Group = group; }
        public UltraExplorerBarGroup Group { get; }
    }

    public delegate void GroupCollapsingEventHandler(object sender, CancelableGroupEventArgs e);
    public delegate void GroupExpandingEventHandler(object sender, CancelableGroupEventArgs e);
    public delegate void SelectedGroupChangingEventHandler(object sender, CancelableGroupEventArgs e);

    public class UltraExplorerBar : Control
    {
        UltraExplorerBarGroup selected;
        public List<UltraExplorerBarGroup> Groups { get; } = new List<UltraExplorerBarGroup>();
        public event GroupCollapsingEventHandler GroupCollapsing;
        public event GroupExpandingEventHandler GroupExpanding;
        public event SelectedGroupChangingEventHandler SelectedGroupChanging;

        public UltraExplorerBarGroup Add(string text)
        {
            var group = new UltraExplorerBarGroup { Owner = this, Text = text };
            Groups.Add(group);
            return group;
        }

        public UltraExplorerBarGroup SelectedGroup
        {
            get => selected;
            set { if (selected != value && Allow("SelectedChanging", value)) selected = value; }
        }

        internal bool Allow(string what, UltraExplorerBarGroup group)
        {
            var e = new CancelableGroupEventArgs(group);
            if (what == "Expanding") GroupExpanding?.Invoke(this, e);
            else if (what == "Collapsing") GroupCollapsing?.Invoke(this, e);
            else SelectedGroupChanging?.Invoke(this, e);
            return !e.Cancel;
        }
    }
}

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridRow
    {
        internal UltraGrid Grid;
        bool expanded;
        public int Index => Grid.Rows.IndexOf(this);

        public bool Expanded
        {
            get => expanded;
            set { if (expanded != value) { expanded = value; Grid.OnRowExpandedChanged(this); } }
        }
    }

    public class RowEventArgs : EventArgs
    {
        public RowEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    public delegate void RowEventHandler(object sender, RowEventArgs e);

    public class UltraGrid : Control
    {
        public List<UltraGridRow> Rows { get; } = new List<UltraGridRow>();
        public event RowEventHandler AfterRowExpanded, AfterRowCollapsed;

        internal void OnRowExpandedChanged(UltraGridRow row) => (row.Expanded ? AfterRowExpanded : AfterRowCollapsed)?.Invoke(this, new RowEventArgs(row));

        public UltraGridRow AddRow()
        {
            var row = new UltraGridRow { Grid = this };
            Rows.Add(row);
            return row;
        }
    }
}

namespace Infragistics.Win.UltraWinTabControl
{
    public class UltraTab
    {
        internal UltraTabControl Owner;
        public string Text { get; set; }
        public bool Visible { get; private set; } = true;

        /// <summary>Closing hides the tab; it stays in the tab collection.</summary>
        public void Close()
        {
            if (!Visible) return;
            Visible = false;
            Owner.OnTabClosed(this);
        }
    }

    public class ActiveTabChangedEventArgs : EventArgs
    {
        public ActiveTabChangedEventArgs(UltraTab tab, UltraTab previousTab) { Tab = tab; PreviousTab = previousTab; }
        public UltraTab Tab { get; }
        public UltraTab PreviousTab { get; }
    }

    public delegate void ActiveTabChangedEventHandler(object sender, ActiveTabChangedEventArgs e);

    public class TabClosedEventArgs : EventArgs
    {
        public TabClosedEventArgs(UltraTab tab) { Tab = tab; }
        public UltraTab Tab { get; }
    }

    public delegate void TabClosedEventHandler(object sender, TabClosedEventArgs e);

    public class UltraTabControl : Control
    {
        UltraTab active;
        public List<UltraTab> Tabs { get; } = new List<UltraTab>();
        public event ActiveTabChangedEventHandler ActiveTabChanged;
        public event TabClosedEventHandler TabClosed;

        internal void OnTabClosed(UltraTab tab) => TabClosed?.Invoke(this, new TabClosedEventArgs(tab));

        public UltraTab Add(string text)
        {
            var tab = new UltraTab { Owner = this, Text = text };
            Tabs.Add(tab);
            return tab;
        }

        public UltraTab ActiveTab
        {
            get => active;
            set
            {
                if (active == value) return;
                UltraTab previous = active;
                active = value;
                ActiveTabChanged?.Invoke(this, new ActiveTabChangedEventArgs(value, previous));
            }
        }
    }
}

namespace Infragistics.Win.UltraWinTree
{
    public class UltraTreeNode
    {
        internal UltraTree Tree;
        bool expanded;
        public string Text { get; set; }
        public List<UltraTreeNode> Nodes { get; } = new List<UltraTreeNode>();
        public UltraTreeNode Parent { get; private set; }
        public List<UltraTreeNode> ParentNodesCollection => Parent != null ? Parent.Nodes : Tree.Nodes;
        public bool HasNodes => Nodes.Count > 0;

        public UltraTreeNode Add(string text)
        {
            var node = new UltraTreeNode { Tree = Tree, Parent = this, Text = text };
            Nodes.Add(node);
            return node;
        }

        public bool Expanded
        {
            get => expanded;
            set { if (expanded != value) { expanded = value; Tree.OnExpandedChanged(this); } }
        }
    }

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(UltraTreeNode node) { TreeNode = node; }
        public UltraTreeNode TreeNode { get; }
    }

    public delegate void AfterNodeChangedEventHandler(object sender, NodeEventArgs e);

    public class UltraTree : Control
    {
        public List<UltraTreeNode> Nodes { get; } = new List<UltraTreeNode>();
        public event AfterNodeChangedEventHandler AfterExpand, AfterCollapse;

        internal void OnExpandedChanged(UltraTreeNode node) => (node.Expanded ? AfterExpand : AfterCollapse)?.Invoke(this, new NodeEventArgs(node));

        public UltraTreeNode Add(string text)
        {
            var node = new UltraTreeNode { Tree = this, Text = text };
            Nodes.Add(node);
            return node;
        }
    }
}
