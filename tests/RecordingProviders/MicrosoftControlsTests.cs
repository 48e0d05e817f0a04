/*
 * Checks Windows Forms recording providers through example scenarios and a Host: recorded check
 * states and up-down values, no recording after disposal, date providers given an empty selection,
 * and an actions provider that reads and writes a radio button's Checked state.
 */
using System.Windows.Forms;
using FensaRex.TestComplete.RecordingHost;
using FensaRex.TestComplete.ThirdPartyControls.MicrosoftControlsSupport;
using Xunit;

public class MicrosoftControlsTests
{
    /// <summary>
    /// The check state is recorded as 1, 2 and then 0, and the last line shows the provider
    /// declining a RadioButton.
    /// </summary>
    [Fact]
    public void CheckBoxRecordsItsCheckStateAndRefusesARadioButton() => Assert.Equal(new[] {
        "CheckBoxRecordingProvider attached to CheckBox",
        "TP_MicrosoftCheckBoxCheckStateChangedEvent TP_MicrosoftCheckBoxCheckState=1",
        "TP_MicrosoftCheckBoxCheckStateChangedEvent TP_MicrosoftCheckBoxCheckState=2",
        "TP_MicrosoftCheckBoxCheckStateChangedEvent TP_MicrosoftCheckBoxCheckState=0",
        "CheckBoxRecordingProvider refused RadioButton" }, ScenarioRun.Lines("CheckBox"));

    [Fact]
    public void UpDownsRecordTheirValue()
    {
        // Index 0 is the attach line, so index 1 is the first recorded step.
        Assert.Equal("TP_MicrosoftUpDownValueChangedEvent TP_MicrosoftUpDownValue=42", ScenarioRun.Lines("NumericUpDown")[1]);
        Assert.Equal("TP_MicrosoftUpDownValueChangedEvent TP_MicrosoftUpDownValue=Green", ScenarioRun.Lines("DomainUpDown")[1]);
    }

    [Fact]
    public void DisposedProviderRecordsNothing()
    {
        var host = new Host();
        var provider = new NumericUpDownRecordingProvider();
        var control = new NumericUpDown();
        host.AttachRecording(provider, control);
        host.DisposeRecording(provider);
        control.Value = 7;
        // Only the attach line remains, so the Value change after disposal reached no handler.
        Assert.Single(host.Lines);
    }

    /// <summary>
    /// Carries the AddedItems property the date providers read; an empty array stands for a cleared
    /// date.
    /// </summary>
    public class SelectionChangedArgs : System.EventArgs
    {
        public object[] AddedItems { get; set; }
    }

    [Fact]
    public void WpfToolkitDateProvidersPassOverAClearedDate()
    {
        var cleared = new SelectionChangedArgs { AddedItems = new object[0] };
        var calendar = new WPFTookitCalendarRecordingProvider();
        // The test passes as long as neither provider throws on an empty AddedItems.
        calendar.OnSelectedDateChanged(calendar, cleared);
        var picker = new WPFTookitDatePickerRecordingProvider();
        picker.OnSelectedDateChanged(picker, cleared);
    }

    [Fact]
    public void RadioButtonActionsReadAndSetChecked()
    {
        var host = new Host();
        var radio = new RadioButton();
        var provider = new RadioButtonActionsProvider();
        // Attaching to a CheckBox is refused; after attaching to the radio button, wChecked reads
        // false, and writing true checks it.
        Assert.False(host.AttachActions(provider, new CheckBox()));
        Assert.True(host.AttachActions(provider, radio));
        Assert.Equal(false, host.GetMember(provider, "wChecked"));
        host.SetMember(provider, "wChecked", true);
        Assert.True(radio.Checked);
    }
}
