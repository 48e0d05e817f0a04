using System;

namespace FensaRex.TestComplete.ControlsSupport {
    /// <summary>
    /// Data keys passed to SetData for recorded steps. As with ControlEventType, no initializer
    /// appears here; without one, every key equals Guid.Empty and all keys collide.
    /// </summary>
    internal sealed class ControlEventData {
        public static readonly Guid CM_CheckBox_Checked;
        public static readonly Guid CM_ToggleButton_Checked;
        public static readonly Guid CM_DropDownButton_Dropped;
        public static readonly Guid CM_ScrollBar_Position;
        public static readonly Guid CM_TrackBar_Position;
        public static readonly Guid CM_DropDown_Dropped;
        public static readonly Guid CM_ComboBox_ItemName;
        public static readonly Guid CM_RadioGroup_ItemName;
        public static readonly Guid CM_CheckedListBox_ItemName;
        public static readonly Guid CM_CheckedListBox_ItemChecked;
        public static readonly Guid CM_ListBox_ItemName;
        public static readonly Guid CM_ListBox_ItemX;
        public static readonly Guid CM_ListBox_ItemY;
        public static readonly Guid CM_TabControl_TabName;
        public static readonly Guid CM_TreeView_ItemName;
        public static readonly Guid CM_TreeView_ItemX;
        public static readonly Guid CM_TreeView_ItemY;
        public static readonly Guid CM_TreeView_ItemExpanded;
        public static readonly Guid CM_GridView_RowName;
        public static readonly Guid CM_GridView_ColumnName;
        public static readonly Guid CM_GridView_ItemX;
        public static readonly Guid CM_GridView_ItemY;
        public static readonly Guid CM_GridView_ChildViews;
        public static readonly Guid CM_Bar_ItemName;
        public static readonly Guid CM_Bar_ItemX;
        public static readonly Guid CM_Bar_ItemY;
        public static readonly Guid CM_Bar_ItemChecked;
        public static readonly Guid CM_ExplorerBar_ItemName;
        public static readonly Guid CM_ExplorerBar_GroupName;
        public static readonly Guid CM_ExplorerBar_GroupExpanded;
        public static readonly Guid CM_StatusBar_ItemName;
        public static readonly Guid CM_StatusBar_ItemX;
        public static readonly Guid CM_StatusBar_ItemY;
        public static readonly Guid CM_PropertyGridView_Entries;
        public static readonly Guid CM_PropertyGridView_ItemX;
        public static readonly Guid CM_PropertyGridView_ItemY;
        public static readonly Guid CM_PropertyGridView_EntryExpanded;
        public static readonly Guid CM_TextEdit_Text;
    }
}
