/*
 * Holds the fixed GUID keys under which recording providers store argument values on a recorded
 * event through IRecordingEvent.SetData. Each field is a static readonly Guid, parsed from its
 * string once when the class is first used. A Guid cannot be a compile-time constant, and readonly
 * keeps the keys from being reassigned. The class carries no instance state. Providers pair these
 * keys with event types from other tables: the DevExpress scroll-bar provider, for example,
 * creates a DevExpressControlsConsts event and fills it under CM_ScrollBar_Position.
 */
using System;

namespace FensaRex.TestComplete.ControlsSupport
{
    /// <summary>
    /// Defines the event arguments GUIDs.
    /// </summary>
    internal sealed class ControlEventData
    {
        /// <summary>
        /// Entries are told apart only by value, so a new entry given the value of an existing one
        /// could not be distinguished from it. A string the Guid constructor cannot parse throws
        /// during static initialization, and after that no field of this class can be reached.
        /// </summary>
        public static readonly Guid CM_CheckBox_Checked = new Guid("C2ADE597-6F39-4258-87DE-306720C9A38C");
        public static readonly Guid CM_ToggleButton_Checked = new Guid("AE45EB2A-F8C5-40E1-B04E-0327201D95C8");
        public static readonly Guid CM_DropDownButton_Dropped = new Guid("3A1644D0-8C2F-4578-919F-4FCF9167E835");
        /// <summary>
        /// BaseScrollBarRecordingProvider.OnScroll sets this to the NewValue of the
        /// ScrollEventArgs, so it holds the position the bar moves to, not the one it left.
        /// </summary>
        public static readonly Guid CM_ScrollBar_Position = new Guid("60249880-B3C8-4FE3-93C8-9ADCC51FAD46");
        /// <summary>
        /// TrackBarControlRecordingProvider sets this from the control's Value property, which it
        /// reads by reflection after EditValueChanged fires.
        /// </summary>
        public static readonly Guid CM_TrackBar_Position = new Guid("E7C4D76F-4EA3-475F-9F04-F9990D47A1F7");
        /// <summary>
        /// PopupBaseEditRecordingProvider sets this to true on Popup. On CloseUp it sets false only
        /// when CloseMode reads "ButtonClick"; closing in any other way records nothing.
        /// </summary>
        public static readonly Guid CM_DropDown_Dropped = new Guid("D9CCE037-B5E1-47C7-93C4-C47E349AC201");
        public static readonly Guid CM_ComboBox_ItemName = new Guid("CBF401A4-C473-4464-89B9-5411DAA4B8B8");
        public static readonly Guid CM_RadioGroup_ItemName = new Guid("2AB19A2A-FE89-4643-9168-1E579D33FB9F");
        public static readonly Guid CM_CheckedListBox_ItemName = new Guid("CBF401A4-7CAB-45b1-B089-5BCA61F4E52D");
        public static readonly Guid CM_CheckedListBox_ItemChecked = new Guid("11F84C12-0A56-4cc0-B9DB-601D8A06C3A6");
        public static readonly Guid CM_ListBox_ItemName = new Guid("11F84C12-BC00-412c-87B9-7471166B0BC3");
        public static readonly Guid CM_ListBox_ItemX = new Guid("11F84C12-DDCA-42a5-A1E9-80B5BCDC61C8");
        public static readonly Guid CM_ListBox_ItemY = new Guid("11F84C12-56B5-4998-BAA2-28F8798FCE15");
        public static readonly Guid CM_TabControl_TabName = new Guid("885EF495-E03A-4C5B-A633-D949CE9AC3A7");
        public static readonly Guid CM_TreeView_ItemName = new Guid("62B4C527-3CB0-4E51-8439-A87DE0FC49EA");
        public static readonly Guid CM_TreeView_ItemX = new Guid("62B4C527-E5E6-4a66-BEDE-5F3C4D35EC62");
        public static readonly Guid CM_TreeView_ItemY = new Guid("62B4C527-AD29-4100-A9CC-8463EAA8716A");
        public static readonly Guid CM_TreeView_ItemExpanded = new Guid("23F56C32-3B84-468A-812F-F72ACDC4F52C");
        public static readonly Guid CM_GridView_RowName = new Guid("59F37BEA-5522-4097-9F9A-5072C94EC64C");
        public static readonly Guid CM_GridView_ColumnName = new Guid("FC7E1E78-F533-4295-84A0-7D6CDB470452");
        public static readonly Guid CM_GridView_ItemX = new Guid("2DF5F30B-E3BE-4E01-87C2-77AA9882E5C7");
        public static readonly Guid CM_GridView_ItemY = new Guid("2DF5F30B-6E6C-4d8c-8530-465001C3ED47");
        public static readonly Guid CM_GridView_ChildViews = new Guid("4B7676DE-B521-460f-8C8E-0897C7367AC6");
        public static readonly Guid CM_Bar_ItemName = new Guid("2F2CE0CF-6229-4CED-AE18-A6A1C87CF745");
        public static readonly Guid CM_Bar_ItemX = new Guid("2F2CE0CF-1E3F-475E-A7EA-D3E66C978B0A");
        public static readonly Guid CM_Bar_ItemY = new Guid("2F2CE0CF-9A18-4d97-B5A6-E81C545C77DF");
        public static readonly Guid CM_Bar_ItemChecked = new Guid("2F2CE0CF-6EDB-4fdb-8A52-42A8C7005416");
        public static readonly Guid CM_ExplorerBar_ItemName = new Guid("2F2CE0CF-1B81-4145-A425-3F37446BBCB3");
        public static readonly Guid CM_ExplorerBar_GroupName = new Guid("2F2CE0CF-0A4C-47d0-A696-B367C7942BE6");
        public static readonly Guid CM_ExplorerBar_GroupExpanded = new Guid("2F2CE0CF-8D86-46EA-9021-545423A423EC");
        public static readonly Guid CM_StatusBar_ItemName = new Guid("2F2CE0CF-A70F-4651-819B-F390146879D2");
        public static readonly Guid CM_StatusBar_ItemX = new Guid("2F2CE0CF-F64F-47F6-9944-CBDA580C9189");
        public static readonly Guid CM_StatusBar_ItemY = new Guid("2F2CE0CF-3FAC-4e8c-A546-D4E387C76FB6");
        public static readonly Guid CM_PropertyGridView_Entries = new Guid("C81E58EC-F269-4de7-B773-59DABD72DBC5");
        public static readonly Guid CM_PropertyGridView_ItemX = new Guid("C81E58EC-DC4B-4d6b-B691-1EEA6104F024");
        public static readonly Guid CM_PropertyGridView_ItemY = new Guid("C81E58EC-8AAA-45e4-B938-29E79835B061");
        public static readonly Guid CM_PropertyGridView_EntryExpanded = new Guid("EC7CE0D4-97F3-4f51-B2F5-01E431B60F01");
        public static readonly Guid CM_TextEdit_Text = new Guid("A6C7F77D-9DD7-44c5-95A6-A22D6B7F2898");
    }
}
