/*
 * Checks the Silverlight-side agent example through the lines it prints. AgentRun is an xUnit
 * class fixture, so AgHostExample.Main runs once and every test in AgAgentTests reads the same
 * Lines list. Some tests check lines by position. Others find a line by its start through
 * AgentRun.Line.
 */
using System.Collections.Generic;
using System.Linq;
using Xunit;

/// <summary>Runs the browser side of the example once: start, every job, application exit.</summary>
public class AgentRun
{
    public readonly List<string> Lines;

    public AgentRun()
    {
        AgHostExample.Main();
        // Lines is taken after Main returns, so it holds the whole run's output.
        Lines = AgHostExample.Lines;
    }

    /// <summary>
    /// Single throws unless exactly one line starts with start, so each prefix used by the tests
    /// must match one line only.
    /// </summary>
    public string Line(string start) => Lines.Single(l => l.StartsWith(start));
}

public class AgAgentTests : IClassFixture<AgentRun>
{
    readonly AgentRun run;
    public AgAgentTests(AgentRun run) { this.run = run; }

    [Fact]
    public void HandshakeOptionsAndNotifyingAgents()
    {
        // The first three lines are checked by position, so the handshake and notification output
        // must come first.
        Assert.Equal("Protocol 1, runtime 4.0.50826, status 1", run.Lines[0]);
        Assert.Equal("Callback Test() on the page thread", run.Lines[1]);
        Assert.Equal("Notifying agent 0, second 1", run.Lines[2]);
    }

    [Fact]
    public void BoxingAndUnboxingKeepEveryValue()
    {
        Assert.Equal("Boolean True, SByte -5, Byte 250, Char A, Int16 -300, UInt16 65000, Int32 -70000, UInt32 4294967295, Single 1.5, Double 2.25, String text", run.Line("Boolean"));
        Assert.Equal("Int64 Int64 hi -2 lo 5, UInt64 hi 1 lo 4294967295, IntPtr lo 16", run.Line("Int64"));
        Assert.Equal("Decimal lo 12345 scale 2 negative True", run.Line("Decimal"));
        Assert.Equal("DateTime 2026-12-14T09:30:00, enum Friday, DBNull DBNull", run.Line("DateTime"));
    }

    [Fact]
    public void ReflectionThroughTheWrappers()
    {
        Assert.Equal("Assemblies: FensaRex.TestComplete.AgAgent, MicrosoftAgControlsSupport, AgHostExample, mscorlib", run.Line("Assemblies"));
        Assert.Equal("Type SampleData (SampleData): fields 1, properties 1, methods get_Label set_Label TryDouble, constructors 1", run.Line("Type"));
        Assert.Equal("TryDouble(\"21\") True, out 42", run.Line("TryDouble"));
        Assert.Equal("Field Count = 7, property Label = seven, access 3", run.Line("Field"));
        Assert.Equal("Array of 3: 0, 0, 9, type System.Array*", run.Line("Array"));
        Assert.Equal("Cookies: 0 0 1", run.Line("Cookies"));
    }

    [Fact]
    public void UiTreeWithPopupsZoomHitTestAndFocus()
    {
        // Each name carries a #number suffix, and repeated names such as dup keep separate
        // entries.
        Assert.Equal("Top: agentLoader#0, nameBox#0, passwordBox#0, cityBox#0, calendar#0, datePicker#0, scrollBar#0, slider#0, dup#0, other#1, dup#2, disabled#3, menu#0", run.Line("Top"));
        Assert.Equal("In the popup: menuItem under menu", run.Line("In the popup"));
        Assert.Equal("dup: text 'Go', pattern 3/3, rect 20,360,120,48, visible True, enabled True, focused False", run.Line("dup:"));
        Assert.Equal("other: text 'Go', pattern 1/3, rect 160,360,120,48, visible True, enabled True, focused False", run.Line("other:"));
        Assert.Equal("menuItem: text 'Menu item', pattern 1/2, rect 610,410,160,40, visible True, enabled True, focused False", run.Line("menuItem:"));
        Assert.Equal("disabled: text 'Off', pattern 1/2, rect 440,360,120,48, visible True, enabled False, focused False", run.Line("disabled:"));
        // (40, 30) falls inside nameBox and (40, 90) does not. The From point line resolves (40,
        // 90) to passwordBox.
        Assert.Equal("Hit test nameBox at (40, 30): True, at (40, 90): False", run.Line("Hit test"));
        Assert.Equal("From point (40, 90): passwordBox, (620, 420): menuItem, focused nameBox", run.Line("From point"));
        Assert.Equal("After SetFocused: passwordBox", run.Line("After SetFocused"));
    }

    [Fact]
    public void PatternLookupWrapsTheProviders()
    {
        Assert.Equal("Value pattern: UIAFakeProvider 'Ann', range value 40 of 100, toggle pattern none", run.Line("Value pattern"));
    }

    [Fact]
    public void EachProviderRecordsOnceAndNothingAfterDispose()
    {
        string[] recorded = run.Lines.Where(l => l.StartsWith("Recorded")).ToArray();
        // Seven Recorded lines, one per input control from nameBox to slider, in the order those
        // controls appear in the Top line.
        Assert.Equal(7, recorded.Length);
        Assert.Equal("Recorded type={bb45ec35-1f5a-450b-809f-0f75f995ef4d}, {eed23c44-446a-4283-87f2-78bc3c907522}=Ann! on nameBox/key-nameBox", recorded[0]);
        Assert.EndsWith("=s3cret on passwordBox/key-passwordBox", recorded[1]);
        Assert.EndsWith("=Paris on cityBox/key-cityBox", recorded[2]);
        Assert.EndsWith("=46380 on calendar/key-calendar", recorded[3]);
        Assert.EndsWith("=46389 on datePicker/key-datePicker", recorded[4]);
        Assert.EndsWith("=25, {f865b3b1-df03-486c-83de-86629390a417}=0 on scrollBar/key-scrollBar", recorded[5]);
        Assert.EndsWith("=45 on slider/key-slider", recorded[6]);
        Assert.Equal("Callback CallFunction(1, 0, 2, 0) on the UI thread", run.Line("Callback CallFunction"));
        Assert.Equal("SyncInvoke on nameBox: True, is sync object True, needs sync True", run.Line("SyncInvoke"));
    }

    [Fact]
    public void ApplicationExitCallsBack()
    {
        // The exit callback must be the very last line, so nothing may be printed after it.
        Assert.Equal("Callback OnApplicationExit() on the UI thread", run.Lines.Last());
    }
}
