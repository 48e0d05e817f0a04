using Xunit;

public class SyncfusionTests
{
    [Theory]
    [InlineData("Syncfusion.CheckBoxAdv", "CM_CheckBox_ClickButton_Event CM_CheckBox_Checked=1|CM_CheckBox_ClickButton_Event CM_CheckBox_Checked=2|CM_CheckBox_ClickButton_Event CM_CheckBox_Checked=0")]
    [InlineData("Syncfusion.ComboBoxBase", "TP_SyncfusionComboBoxBase_DropDown |TP_SyncfusionComboBoxBase_CloseUp ")]
    [InlineData("Syncfusion.ComboDropDown", "TP_SyncfusionComboDropDown_DropDownChanged CM_DropDown_Dropped=True|TP_SyncfusionComboDropDown_CloseUp CM_DropDown_Dropped=False")]
    [InlineData("Syncfusion.ScrollBarCustomDraw", "CM_ScrollBar_wPosition_Event CM_ScrollBar_Position=15")]
    [InlineData("Syncfusion.TrackBarEx", "CM_TrackBar_wPosition_Event CM_ScrollBar_Position=4")]
    [InlineData("Syncfusion.TabControlAdv", "CM_ClosableTabControl_CloseTab_Event CM_TabControl_TabName=1")]
    [InlineData("Syncfusion.TreeViewAdv", "CM_TreeView_ExpandItem_Event CM_TreeView_ItemExpanded=True, CM_TreeView_ItemName=Root|Child|CM_TreeView_ExpandItem_Event CM_TreeView_ItemExpanded=False, CM_TreeView_ItemName=Root|Child")]
    [InlineData("Syncfusion.XPToolBar", "TP_SyncfusionXPToolBarItemCheckStateChanged CM_Bar_ItemChecked=True|TP_SyncfusionXPToolBarItemCheckStateChanged CM_Bar_ItemChecked=False")]
    public void ProviderRecordsItsSteps(string scenario, string steps)
    {
        var lines = ScenarioRun.Lines(scenario);
        Assert.Contains(" attached to ", lines[0]);
        Assert.Equal(steps, string.Join("|", lines.GetRange(1, lines.Count - 1)));
    }
}
