Imports System.Diagnostics
Imports FensaRex.TestComplete

Public Class TestLogTests

    ''' <summary>Started as a program: opens 013's form and clicks Execute, as a user does.</summary>
    Public Shared Sub Main()
        ' RunExecute starts this assembly under mono, so this Main is the child process whose
        ' click writes the log file that the tests read back.
        Dim form As New Global.TestLog.Form1()
        form.Show()
        CType(form.Controls("Button1"), Button).PerformClick()
    End Sub

    Private Shared Function RunExecute(plugins As String) As String()
        ' A fresh GUID-named folder for each call keeps repeated or parallel runs from reading
        ' each other's log.
        Dim logFile = Path.Combine(Path.GetTempPath(), "tc-test-" & Guid.NewGuid().ToString("N"), "log.txt")
        ' The assembly path is quoted so that a path with spaces stays one argument.
        Dim info As New ProcessStartInfo("mono", """" & GetType(TestLogTests).Assembly.Location & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        ' The working directory is the 013_TestLog/src folder, reached four levels up from the
        ' test assembly's folder; relative paths in the child resolve against it.
        info.WorkingDirectory = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(TestLogTests).Assembly.Location), "..", "..", "..", "..", "013_TestLog", "src"))
        ' Settings reach the child only through its environment; an empty TC_PLUGINS selects the
        ' run without the plug-in.
        info.EnvironmentVariables("TC_PLUGINS") = plugins
        info.EnvironmentVariables("TC_LOG") = logFile
        Using p = Process.Start(info)
            ' Output is drained before WaitForExit so that a full pipe buffer cannot stall the
            ' child.
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
        ' Each element is one log line, and the tests index them by fixed position, so any change
        ' in entry order breaks them.
        Return File.ReadAllLines(logFile)
    End Function

    <Fact>
    Public Sub ExecuteWithCompatibilityPluginLogsNodes()
        ' With the plug-in, entry 10 reports priority 400 and has no {Italic} style, whereas the
        ' run without it gives 300 with {Italic}.
        Dim log = RunExecute("TestComplete 3 Compatibility Plug-in")
        Assert.Equal("Test log of Test Log_VBNET_VBScript\TestLog", log(0))
        Assert.Equal("[Folder] First folder (priority 300)", log(9))
        Assert.Equal("  [Folder] Another level folder (priority 400)", log(10))
        ' Four leading spaces mean the entry sits two folder levels deep.
        Assert.Equal("    [Error] An error | An error with priority = pmHigher (priority 400)", log(14))
        Assert.Matches("^  \[Picture\] Sys.Desktop.Picture\(0, 0, 100, 100\) \(priority 300\) <picture1.png>$", log(16))
        Assert.Equal("[Folder] Second folder (priority 400)", log(18))
        Assert.Equal("  [Message] Error Count = 3 (priority 300) {FontColor=#0000C0, BackColor=#00FFFF}", log(19))
        Assert.Equal("  [Message] Image Count = 2 (priority 300) {FontColor=#0000C0, BackColor=#00FFFF}", log(22))
        Assert.Equal("  [Message] Message Count = 8 (priority 300) {FontColor=#0000C0, BackColor=#00FFFF}", log(23))
        ' The totals of 3 errors and 2 pictures agree with the Error Count and Image Count
        ' messages at entries 19 and 22.
        Assert.Equal("Errors: 3, Warnings: 3, Events: 3, Pictures: 2, Messages: 9", log(24))
    End Sub

    <Fact>
    Public Sub ExecuteWithoutPluginLogsFolders()
        Dim log = RunExecute("")
        Assert.Equal("[Folder] First folder | Use folders to group similiar fragments of log mesages (priority 300)", log(9))
        Assert.Equal("  [Folder] Another level folder (priority 300) {Italic}", log(10))
        Assert.Equal("    [Event] An event | An event with priority = pmHighest (priority 500)", log(15))
        Assert.Matches("^  \[Picture\] Sys.Desktop.PictureUnderMouse \| A rectangle with the mouse cursor in the centre \(priority 300\) <picture2.png>$", log(17))
        Assert.Equal("[Folder] Second folder (priority 100) {Bold}", log(18))
        Assert.Matches("^  \[Message\] Error Count = 3 \(priority 300\) {FontColor=#0000C0, BackColor=#00FFFF} <picture3.png>$", log(19))
        Assert.Equal("  [Message] Image Count = 2 (priority 300) {FontColor=#0000C0, BackColor=#00FFFF}", log(22))
        Assert.Equal("[Message] A message | Priority = 9 (Can be used as a tag) (priority 9)", log(24))
    End Sub

    <Fact>
    Public Sub MissingSuiteStopsTheRunnerAndShowsTheError()
        Dim logFile = Path.Combine(Path.GetTempPath(), "tc-test-" & Guid.NewGuid().ToString("N"), "log.txt")
        ' TC_LOG is set on the test's own process because here the form runs in-process rather
        ' than through RunExecute.
        Environment.SetEnvironmentVariable("TC_LOG", logFile)
        Dim form As New Global.TestLog.Form1()
        form.Show()
        Dim dialogs As New List(Of String)
        ' A WinForms Timer ticks only while messages are pumped, so it can close modal dialogs
        ' opened during the click, which would otherwise hold PerformClick.
        Dim timer As New Timer() With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   ' Open forms are copied to a list first, since closing one
                                   ' changes Application.OpenForms during enumeration.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If f.Modal Then dialogs.Add(f.GetType().Name) : f.Close()
                                   Next
                               End Sub
        timer.Start()
        CType(form.Controls("Button1"), Button).PerformClick()
        timer.Stop()
        ' Exactly one modal dialog must appear, and the log must still begin with the "Test log"
        ' header.
        Assert.Single(dialogs)
        Assert.Equal("Test log", File.ReadAllLines(logFile)(0))
        form.Dispose()
    End Sub
End Class
