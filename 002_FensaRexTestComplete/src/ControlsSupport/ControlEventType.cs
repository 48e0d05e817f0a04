using System;

namespace FensaRex.TestComplete.ControlsSupport {
    /// <summary>
    /// Event type identifiers for generic control steps. No initializer is shown here, so each
    /// field holds whatever a static constructor elsewhere assigns. Without one, every field equals
    /// Guid.Empty and the event types cannot be told apart.
    /// </summary>
    internal sealed class ControlEventType {
        public static readonly Guid CM_Button_ClickButton_Event;
        public static readonly Guid CM_RadioButton_ClickButton_Event;
        public static readonly Guid CM_CheckBox_ClickButton_Event;
        public static readonly Guid CM_ToggleButton_ClickButton_Event;
        public static readonly Guid CM_DropDownButton_ClickButton_Event;
        public static readonly Guid CM_DropDownButton_DropDown_Event;
        public static readonly Guid CM_SimpleHyperLink_ClickLink_Event;
        public static readonly Guid CM_ScrollBar_wPosition_Event;
        public static readonly Guid CM_TrackBar_wPosition_Event;
        public static readonly Guid CM_DropDown_DropDown_Event;
        public static readonly Guid CM_ComboBox_ClickItem_Event;
        public static readonly Guid CM_RadioGroup_ClickItem_Event;
        public static readonly Guid CM_CheckedListBox_CheckItem_Event;
        public static readonly Guid CM_ListBox_ClickItem_Event;
        public static readonly Guid CM_ListBox_DblClickItem_Event;
        public static readonly Guid CM_TabControl_ClickTab_Event;
        public static readonly Guid CM_ClosableTabControl_CloseTab_Event;
        public static readonly Guid CM_TreeView_ClickItem_Event;
        public static readonly Guid CM_TreeView_DblClickItem_Event;
        public static readonly Guid CM_TreeView_ExpandItem_Event;
        public static readonly Guid CM_GridView_ClickCell_Event;
        public static readonly Guid CM_GridView_DblClickCell_Event;
        public static readonly Guid CM_GridView_ClickRowIndicator_Event;
        public static readonly Guid CM_GridView_DblClickRowIndicator_Event;
        public static readonly Guid CM_GridView_ClickColumnHeader_Event;
        public static readonly Guid CM_GridView_DblClickColumnHeader_Event;
        public static readonly Guid CM_GridView_ClickNewRowCell_Event;
        public static readonly Guid CM_GridView_DblClickNewRowCell_Event;
        public static readonly Guid CM_GridView_ClickNewRowIndicator_Event;
        public static readonly Guid CM_GridView_DblClickNewRowIndicator_Event;
        public static readonly Guid CM_Bar_ClickItem_Event;
        public static readonly Guid CM_Bar_DblClickItem_Event;
        public static readonly Guid CM_Bar_CheckItem_Event;
        public static readonly Guid CM_ExplorerBar_ClickItem_Event;
        public static readonly Guid CM_ExplorerBar_ExpandGroup_Event;
        public static readonly Guid CM_StatusBar_ClickItem_Event;
        public static readonly Guid CM_StatusBar_DblClickItem_Event;
        public static readonly Guid CM_PropertyGridView_ClickLabel_Event;
        public static readonly Guid CM_PropertyGridView_DblClickLabel_Event;
        public static readonly Guid CM_PropertyGridView_ClickValue_Event;
        public static readonly Guid CM_PropertyGridView_DblClickValue_Event;
        public static readonly Guid CM_PropertyGridView_Expand_Event;
        public static readonly Guid CM_TextEdit_SetText_Event;
    }
}
