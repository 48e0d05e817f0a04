using System.Collections.Generic;
using FensaRex.TestComplete.RecordingHost;

static class ScenarioRun
{
    /// <summary>Runs one scenario of the recording-host example and returns the lines the host printed.</summary>
    public static List<string> Lines(string scenario)
    {
        var host = new Host();
        Scenarios.All[scenario](host);
        return host.Lines;
    }
}
