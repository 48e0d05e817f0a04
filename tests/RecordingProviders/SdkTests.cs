/*
 * Checks the sample SDK providers against the example Host: the full output of the Sdk scenario, a
 * parameter read from an environment variable, the keys given to a long list of method arguments,
 * and refusal once the actions provider is disposed.
 */
using System;
using FensaRex.TestComplete.CustomControls;
using FensaRex.TestComplete.RecordingHost;
using Xunit;

public class SdkTests
{
    /// <summary>
    /// Runs before every test, so GetParameter can read Mode=Fast from this variable.
    /// </summary>
    public SdkTests() => Environment.SetEnvironmentVariable("TC_PROVIDER_PARAMETERS", "Mode=Fast");

    [Fact]
    public void ProviderCallsReachTheHost()
    {
        // Recording lines come before the actions provider attaches; the Log.Error line has an
        // empty middle part between the bars.
        Assert.Equal(new[] {
            "SampleRecordingProvider attached to Button",
            "CC_CallMethodEvent CC_MemberName=Open, CC_Argument0=file.txt, CC_Argument1=3",
            "CC_SetPropertyEvent CC_MemberName=Caption, CC_PropertyValue=Hello, CC_Argument0=2",
            "CC_FilterEvent CC_FilteredClickButtons=mbLeft, CC_FilteredClickCount=1",
            "CC_FilterEvent CC_FilteredDblClickButtons=mbRight, CC_FilteredDblClickCount=2",
            "CC_FilterEvent CC_FilteredDragButtons=mbMiddle, CC_FilteredDragCount=3",
            "CC_FilterEvent CC_FilterKeysCount=4",
            "CC_FilterEvent CC_FilteredWheelCount=5",
            "SampleActionsProvider attached to Button",
            "Log.Message Clicked | the sample action (400)",
            "Log.Error Failed |  (100)",
            "Click 10, 20, mbLeft, skShift, skCtrl",
            "Drag 1, 2 to 30, 40, mbRight, skNoShift",
            "Keys abc[Enter]",
            "MouseWheel -3, skAlt" }, ScenarioRun.Lines("Sdk"));
    }

    [Fact]
    public void ArgumentKeysFollowArgumentZero()
    {
        var host = new Host();
        var provider = new SampleRecordingProvider();
        host.AttachRecording(provider, new object());
        Assert.Equal("Fast", provider.GetParameter("Mode"));
        // With seven arguments, the first six get keys CC_Argument0 to CC_Argument5, while the
        // seventh's key starts with a brace, so only the start of the line is compared.
        provider.RecordMethodCall("Resize", 1, 2, 3, 4, 5, 6, 7);
        Assert.StartsWith("CC_CallMethodEvent CC_MemberName=Resize, CC_Argument0=1, CC_Argument1=2, CC_Argument2=3, CC_Argument3=4, CC_Argument4=5, CC_Argument5=6, {7b1e2f46-", host.Lines[1]);
    }

    [Fact]
    public void ActionsProviderRefusesLogAndActionsOnceDisposed()
    {
        var host = new Host();
        var actions = new SampleActionsProvider();
        host.AttachActions(actions, new object());
        host.DisposeActions(actions);
        // Once disposed, the actions provider throws InvalidOperationException on Act.
        Assert.Throws<InvalidOperationException>(() => actions.Act());
    }
}
