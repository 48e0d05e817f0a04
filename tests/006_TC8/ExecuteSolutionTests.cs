using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Microsoft.Build.Framework;
using Microsoft.Win32;
using TC8;
using Xunit;

public class ExecuteSolutionTests : IBuildEngine
{
    /// <summary>
    /// Goes four directory levels up from the test assembly's folder to reach the tests root that
    /// holds 006_TC8 and out.
    /// </summary>
    static readonly string Root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(ExecuteSolutionTests).Assembly.Location), "..", "..", "..", ".."));
    static readonly string Example = Path.Combine(Root, "006_TC8", "example");
    readonly List<string> log = new List<string>();

    /// <summary>
    /// xUnit creates an instance per test, so registration runs again before each test, including
    /// after the registry-deleting test.
    /// </summary>
    public ExecuteSolutionTests() => Run("mono", Path.Combine(Root, "out", "TestTool", "bin", "TestComplete.exe") + " /register");

    static string Run(string program, string arguments)
    {
        var info = new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = Example };
        using (var p = Process.Start(info))
        {
            // Standard output is read to the end before WaitForExit, so a full output pipe cannot
            // block the child process.
            string output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            // Appends "exit N" so callers can check the exit code with EndsWith, as in "exit 0".
            return output + "exit " + p.ExitCode;
        }
    }

    bool Execute(ExecuteSolution task)
    {
        // Assigning BuildEngine routes the task's logging into the Log* methods below.
        task.BuildEngine = this;
        return task.Execute();
    }

    [Fact]
    public void ExampleBuildRunsThePassingSuite()
    {
        string output = Run("xbuild", "/nologo /v:normal RunSuite.proj");
        Assert.Contains("TestComplete /Run /Exit /ns /SilentMode " + Path.Combine(Example, "Passing.pjs"), output);
        Assert.Contains("Orders\\EditOrder: passed", output);
        Assert.Contains("Test execution succeeded.", output);
        Assert.Contains("Succeeded: True", output);
        Assert.EndsWith("exit 0", output);
    }

    [Fact]
    public void FailingSuiteFailsTheBuildOnlyWithStopIfFail()
    {
        // Without StopIfFail set, a failing suite makes Execute return false. With StopIfFail
        // false, Execute returns true, but Succeeded stays false and a warning is logged.
        var task = new ExecuteSolution { SolutionFile = Path.Combine(Example, "Failing.pjs") };
        Assert.False(Execute(task));
        Assert.False(task.Succeeded);
        Assert.Contains("message: Orders\\DeleteOrder: failed", log);
        Assert.Contains("error: Execution failed", log);

        // log is not cleared here, so the later assertions also see entries from the first run.
        task = new ExecuteSolution { SolutionFile = Path.Combine(Example, "Failing.pjs"), StopIfFail = false };
        Assert.True(Execute(task));
        Assert.False(task.Succeeded);
        Assert.Contains("warning: Test execution failed.", log);
    }

    [Fact]
    public void LogFileIsCheckedAndPassedOn()
    {
        // A relative LogFile only logs a warning, and the run still succeeds.
        Assert.True(Execute(new ExecuteSolution { SolutionFile = Path.Combine(Example, "Passing.pjs"), LogFile = "relative.txt" }));
        Assert.Contains("warning: The specified path to the exported log is relative. The log will not be created, because the path, if specified, must be absolute.", log);

        // Clearing log lets the next assertions see only the invalid-path run.
        log.Clear();
        Assert.False(Execute(new ExecuteSolution { SolutionFile = Path.Combine(Example, "Passing.pjs"), LogFile = "in\0valid" }));
        Assert.Contains("error: The specified path to the exported log is invalid.", log);
        // No "message: TestComplete" line means the invalid path stops the task before it builds
        // the command line.
        Assert.DoesNotContain(log, l => l.StartsWith("message: TestComplete"));

        string exported = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".txt");
        Assert.True(Execute(new ExecuteSolution { SolutionFile = Path.Combine(Example, "Passing.pjs"), LogFile = exported }));
        // An absolute LogFile is passed to the tool as /el:<path> after the solution file.
        Assert.Contains("message: TestComplete /Run /Exit /ns /SilentMode " + Path.Combine(Example, "Passing.pjs") + " /el:" + exported, log);
        // The exported file must exist, and its fourth line holds the run result.
        Assert.Equal("Run passed.", File.ReadAllLines(exported)[3]);
    }

    [Fact]
    public void NonInteractiveRunUsesTestExecute()
    {
        var task = new ExecuteSolution { SolutionFile = Path.Combine(Example, "Passing.pjs"), GUIInteractive = false };
        Assert.True(Execute(task));
        Assert.True(task.Succeeded);
        // Setting GUIInteractive to false switches the launched command from TestComplete to
        // TestExecute.
        Assert.Contains(log, l => l.StartsWith("message: TestExecute /Run"));
    }

    [Fact]
    public void WithoutARegisteredToolTheTaskFailsWithAnError()
    {
        // Both registry keys are deleted so the task cannot find the tool, and the finally block
        // registers it again.
        Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Wow6432Node\FensaRex");
        Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\FensaRex");
        try
        {
            var task = new ExecuteSolution { SolutionFile = Path.Combine(Example, "Passing.pjs") };
            Assert.False(Execute(task));
            // The message has nothing after "Executable: ", because no path was found.
            Assert.Contains("message: Executable: ", log);
            Assert.Contains("error: Execution failed", log);
        }
        finally
        {
            Run("mono", Path.Combine(Root, "out", "TestTool", "bin", "TestComplete.exe") + " /register");
        }
    }

    public void LogErrorEvent(BuildErrorEventArgs e) => log.Add("error: " + e.Message);
    public void LogWarningEvent(BuildWarningEventArgs e) => log.Add("warning: " + e.Message);
    public void LogMessageEvent(BuildMessageEventArgs e) => log.Add("message: " + e.Message);
    public void LogCustomEvent(CustomBuildEventArgs e) => log.Add("custom: " + e.Message);
    /// <summary>
    /// The remaining IBuildEngine members return fixed values: nested builds report failure, and
    /// ContinueOnError is false.
    /// </summary>
    public bool BuildProjectFile(string projectFileName, string[] targetNames, IDictionary globalProperties, IDictionary targetOutputs) => false;
    public bool ContinueOnError => false;
    public int LineNumberOfTaskNode => 0;
    public int ColumnNumberOfTaskNode => 0;
    public string ProjectFileOfTaskNode => "test.proj";
}
