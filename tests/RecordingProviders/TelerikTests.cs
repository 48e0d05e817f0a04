using Xunit;

public class TelerikTests
{
    [Theory]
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
    public void ProviderRecordsItsSteps(string scenario, string steps)
    {
        var lines = ScenarioRun.Lines(scenario);
        Assert.Contains(" attached to ", lines[0]);
        Assert.Equal(steps, string.Join("|", lines.GetRange(1, lines.Count - 1)));
    }
}
