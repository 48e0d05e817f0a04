/*
 * Runs each named scenario of the recording-host example and compares the steps its vendor
 * provider recorded with the expected text. The lines after the attach line are joined with '|'.
 * Any run of digits, with an optional minus sign, that follows a letter and a colon is replaced by
 * ':#' before the comparison. Two more tests cover the tree view provider: which clicks carry a
 * click offset, and that a click on empty space records nothing.
 */
using System.Text.RegularExpressions;
using Xunit;

/// <summary>Each vendor provider (001, 002, 015, 021) records the steps of its scenario in the recording-host example.</summary>
public class VendorProviderTests
{
    /// <summary>
    /// Shared prefix of the editor-button event and field names, kept in one constant to shorten
    /// the long expected string built in the data below.
    /// </summary>
    const string Editors = "TP_InfragisticsUltraEditorButtons_";

    /// <summary>
    /// Each row pairs a scenario name with its expected steps joined by '|'. Where an event carries
    /// no fields, the step ends in a space, because the event name and its empty field list are
    /// still separated by one. Tree item paths such as Root|Folder also use '|', so those rows hold
    /// more bars than steps. Object hash values in the editor-button and explorer-bar rows appear
    /// as ':#', matching the replacement made before comparing.
    /// </summary>
    [Theory]
    [InlineData("DevExpress.CheckEdit", "TP_DevExpressCheckEdit_CheckStateChangedEvent TP_DevExpressCheckEdit_CheckState=1|TP_DevExpressCheckEdit_CheckStateChangedEvent TP_DevExpressCheckEdit_CheckState=2")]
    [InlineData("DevExpress.CheckedListBoxControl", "TP_DevExpressCheckedListBoxControl_ItemCheckEvent TP_DevExpressListBoxControl_ItemIndex=2, TP_DevExpressCheckedListBoxControl_ItemState=1|TP_DevExpressCheckedListBoxControl_ItemCheckEvent TP_DevExpressListBoxControl_ItemIndex=2, TP_DevExpressCheckedListBoxControl_ItemState=0")]
    [InlineData("DevExpress.PopupBaseEdit", "TP_DevExpressPopupBaseEdit_PopupEvent CM_DropDown_Dropped=True|TP_DevExpressPopupBaseEdit_PopupEvent CM_DropDown_Dropped=True|TP_DevExpressPopupBaseEdit_PopupEvent CM_DropDown_Dropped=False")]
    [InlineData("DevExpress.DateEdit", "TP_DevExpressDateEdit_DateTimeChangedEvent TP_DevExpressDateEdit_Date=12/24/2026 00:00:00")]
    [InlineData("DevExpress.SpinEdit", "TP_DevExpressSpinEdit_ValueChangedEvent TP_DevExpressSpinEdit_Value=12.5")]
    [InlineData("DevExpress.TimeEdit", "TP_DevExpressTimeEdit_EditValueChangedEvent TP_DevExpressTimeEdit_Time=01/01/2026 09:30:00")]
    [InlineData("DevExpress.TrackBarControl", "TP_DevExpressTrackBarControl_EditValueChangedEvent CM_TrackBar_Position=7")]
    [InlineData("DevExpress.ScrollBar", "TP_DevExpressScrollBar_ScrollEvent CM_ScrollBar_Position=30")]
    [InlineData("DevExpress.NavBar", "TP_DevExpressXtraNavBarControl_OnGroupExpanded TP_DevExpressXtraNavBarControl_GroupIndex=1|TP_DevExpressXtraNavBarControl_OnGroupCollapsed TP_DevExpressXtraNavBarControl_GroupIndex=1|TP_DevExpressXtraNavBarControl_OnGroupExpanded TP_DevExpressXtraNavBarControl_GroupIndex=0|TP_DevExpressXtraNavBarControl_OnCollapsed |TP_DevExpressXtraNavBarControl_OnExpanded ")]
    [InlineData("DevExpress.XtraTab", "TP_DevExpressXtraTabControl_SelectedPageChanged CM_TabControl_TabName=General|TP_DevExpressXtraTabControl_SelectedPageChanged CM_TabControl_TabName=2")]
    [InlineData("DevExpress.XtraTreeList", "TP_DevExpressTreeListBeforeExpandNode |TP_DevExpressTreeListBeforeCollapseNode ")]
    [InlineData("Syncfusion.CheckBoxAdv", "CM_CheckBox_ClickButton_Event CM_CheckBox_Checked=1|CM_CheckBox_ClickButton_Event CM_CheckBox_Checked=2|CM_CheckBox_ClickButton_Event CM_CheckBox_Checked=0")]
    [InlineData("Syncfusion.ComboBoxBase", "TP_SyncfusionComboBoxBase_DropDown |TP_SyncfusionComboBoxBase_CloseUp ")]
    [InlineData("Syncfusion.ComboDropDown", "TP_SyncfusionComboDropDown_DropDownChanged CM_DropDown_Dropped=True|TP_SyncfusionComboDropDown_CloseUp CM_DropDown_Dropped=False")]
    [InlineData("Syncfusion.ScrollBarCustomDraw", "CM_ScrollBar_wPosition_Event CM_ScrollBar_Position=15")]
    [InlineData("Syncfusion.TrackBarEx", "CM_TrackBar_wPosition_Event CM_ScrollBar_Position=4")]
    [InlineData("Syncfusion.TabControlAdv", "CM_ClosableTabControl_CloseTab_Event CM_TabControl_TabName=1")]
    [InlineData("Syncfusion.XPToolBar", "TP_SyncfusionXPToolBarItemCheckStateChanged CM_Bar_ItemChecked=True|TP_SyncfusionXPToolBarItemCheckStateChanged CM_Bar_ItemChecked=False")]
    [InlineData("Telerik.RadCalendar", "TP_TelerikRadCalendarDateChangedEvent TP_CalendarSelectedDate=07/04/2026 00:00:00")]
    [InlineData("Telerik.RadCheckBox", "TP_RadCheckBoxStateChanged_Event CM_CheckBox_Checked=1|TP_RadCheckBoxStateChanged_Event CM_CheckBox_Checked=2")]
    [InlineData("Telerik.RadComboBox", "TP_TelerikRadComboBoxDropDownEvent |TP_TelerikRadComboBoxCloseUpEvent ")]
    [InlineData("Telerik.RadDateTimePicker", "TP_TelerikRadDateTimePickerValueChangedEvent TP_CalendarSelectedDate=02/01/2027 00:00:00")]
    [InlineData("Telerik.RadMaskedEditBox", "TP_TelerikRadMaskedEditBoxValueChangedEvent CM_TextEdit_Text=555-0100")]
    [InlineData("Telerik.RadMultiColumnComboBox", "TP_TelerikRadMultiColumnComboBoxDropDownEvent |TP_TelerikRadMultiColumnComboBoxCloseUpEvent ")]
    [InlineData("Telerik.RadScrollBar", "TP_TelerikRadScrollBarValueChangedEvent TP_TelerikRadScrollBarValue=64")]
    [InlineData("Telerik.RadSpinEditor", "TP_TelerikRadSpinEditorValueChangedEvent TP_TelerikRadSpinEditorNewValue=3.25")]
    [InlineData("Telerik.RadTextBox", "TP_TelerikRadTextBoxTextChangingEvent CM_TextEdit_Text=hello")]
    [InlineData("Telerik.RadToggleButton", "TP_TelerikRadToggleButtonStateChangedEvent CM_ToggleButton_Checked=1|TP_TelerikRadToggleButtonStateChangedEvent CM_ToggleButton_Checked=0")]
    [InlineData("Telerik.RadTrackBar", "TP_TelerikRadTrackBarValueChangedEvent TP_TelerikRadScrollBarValue=9")]
    [InlineData("Infragistics.UltraButton", "TP_InfragisticsUltraButton_ClickEvent ")]
    [InlineData("Infragistics.UltraDropDownButton", "TP_InfragisticsUltraDropDownButton_ClickEvent |TP_InfragisticsUltraDropDownButton_DropDownEvent |TP_InfragisticsUltraDropDownButton_ClosedUpEvent ")]
    [InlineData("Infragistics.EditorButtons",
        Editors + "AfterCheckStateChangedEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinEditors.StateEditorButton:#, " + Editors + "CheckState=1|" +
        Editors + "BeforeDropDownEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinEditors.DropDownEditorButton:#|" +
        Editors + "AfterCloseUpEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinEditors.DropDownEditorButton:#|" +
        Editors + "ClickEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinEditors.EditorButton:#, " + Editors + "ClickCount=1|" +
        Editors + "SpinEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinEditors.SpinEditorButton:#, " + Editors + "SpinDirection=0|" +
        Editors + "SpinEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinEditors.SpinEditorButton:#, " + Editors + "SpinDirection=1")]
    [InlineData("Infragistics.UltraExplorerBar", "TP_InfragisticsUltraExplorerBar_GroupExpandingEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup:#|TP_InfragisticsUltraExplorerBar_GroupCollapsingEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup:#|TP_InfragisticsUltraExplorerBar_SelectedGroupChangingEvent TP_ClrObjectHashString=Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarGroup:#")]
    [InlineData("Infragistics.UltraGrid", "TP_InfragisticsUltraGrid_AfterRowExpandedEvent CM_GridView_RowName=1, TP_GridExpandState=True|TP_InfragisticsUltraGrid_AfterRowExpandedEvent CM_GridView_RowName=1, TP_GridExpandState=False")]
    [InlineData("Infragistics.UltraTabControl", "TP_InfragisticsUltraTabControl_ActiveTabChangedEvent CM_TabControl_TabName=General|TP_InfragisticsUltraTabControl_ActiveTabChangedEvent CM_TabControl_TabName=2|TP_InfragisticsUltraTabControl_TabClosedEvent CM_TabControl_TabName=1")]
    [InlineData("Infragistics.UltraTree", "TP_InfragisticsUltraTree_AfterExpandEvent CM_TreeView_ItemName=Root|Folder, CM_TreeView_ItemExpanded=True|TP_InfragisticsUltraTree_AfterExpandEvent CM_TreeView_ItemName=Root|Folder, CM_TreeView_ItemExpanded=False")]
    public void ProviderRecordsItsSteps(string scenario, string steps)
    {
        // Each call builds a fresh Host, so the lines hold only this scenario: the attach line
        // first, then the steps.
        var lines = ScenarioRun.Lines(scenario);
        // Only the attach line's wording is checked, since the provider name in it differs from
        // row to row.
        Assert.Contains(" attached to ", lines[0]);
        // Object hash codes differ from run to run.
        Assert.Equal(steps, Regex.Replace(string.Join("|", lines.GetRange(1, lines.Count - 1)), "(?<=[A-Za-z]):-?[0-9]+", ":#"));
    }

    [Fact]
    public void TreeViewAdvRecordsTheClickOffsetOnlyInsideCheckBoxNodes()
    {
        // Expand and collapse of Root|Child and a click on Root carry no offset; only the
        // double-click on Options records X=6 and Y=5, which by the test's name is a node with a
        // check box.
        var lines = ScenarioRun.Lines("Syncfusion.TreeViewAdv");
        Assert.Equal(new[]
        {
            "CM_TreeView_ExpandItem_Event CM_TreeView_ItemExpanded=True, CM_TreeView_ItemName=Root|Child",
            "CM_TreeView_ExpandItem_Event CM_TreeView_ItemExpanded=False, CM_TreeView_ItemName=Root|Child",
            "CM_TreeView_ClickItem_Event CM_TreeView_ItemName=Root",
            "CM_TreeView_DblClickItem_Event CM_TreeView_ItemX=6, CM_TreeView_ItemY=5, CM_TreeView_ItemName=Options",
        }, lines.GetRange(1, lines.Count - 1));
    }

    [Fact]
    public void TreeViewAdvRecordsNoClickOnEmptySpace()
    {
        var host = new FensaRex.TestComplete.RecordingHost.Host();
        // A fresh tree view with Root as its only node.
        var tree = new Syncfusion.Windows.Forms.Tools.TreeViewAdv();
        tree.Add("Root");
        var provider = new FensaRex.TestComplete.ThirdPartyControls.SyncfusionControlsSupport.TreeViewAdvRecordingProvider();
        host.AttachRecording(provider, tree);
        // The click point lies 500 pixels down, far below the single node, so no node is hit.
        provider.OnClick(tree, new System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 5, 500, 0));
        // Only the attach line remains, so the click recorded nothing.
        Assert.Single(host.Lines);
    }
}
