using System.Text.RegularExpressions;
using Xunit;

public class InfragisticsTests
{
    const string Editors = "TP_InfragisticsUltraEditorButtons_";

    [Theory]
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
        var lines = ScenarioRun.Lines(scenario);
        Assert.Contains(" attached to ", lines[0]);
        Assert.Equal(steps, Regex.Replace(string.Join("|", lines.GetRange(1, lines.Count - 1)), ":-?[0-9]+", ":#"));
    }
}
