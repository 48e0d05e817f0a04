using Xunit;

public class DevExpressTests
{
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
    public void ProviderRecordsItsSteps(string scenario, string steps)
    {
        var lines = ScenarioRun.Lines(scenario);
        Assert.Contains(" attached to ", lines[0]);
        Assert.Equal(steps.Split('|'), lines.GetRange(1, lines.Count - 1));
    }
}
