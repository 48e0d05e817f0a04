' Runs a scripted test from a form button. It attaches an event control to the testing host,
' writes log entries, launches Notepad from the tested-apps list, clicks its menu and edit area,
' then detaches and ends the process. While the control is attached, its handlers rewrite or lock
' log entries, capture unexpected windows and log each validated object. Option Strict Off allows
' the untyped Notepad and answer variables to be used late-bound.
Option Strict Off
Option Explicit On 
Imports System
Imports System.Windows.Forms
Imports FensaRex.TestComplete.Connect
Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.Form1)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        StartTest()
    End Sub

    Private Sub StartTest()
        ' Attaching comes first so the event handlers below can receive events raised by the Log,
        ' Sys and TestedApps calls that follow.
        AxEventControl1.AttachToTestComplete()
        Dim var_Answer, obj_Notepad
        Dim str_OSName As String
        str_OSName = Sys.OSInfo.Name

        Log.Message("A message")
        ' Priority 100 is the value OnLogError checks, so this entry gets locked while the
        ' priority 500 entry is only rewritten.
        Log.Error("An error with the lowest priority", "", 100)
        Log.Error("An error with the highest priority", "", 500)
        TestedApps.Items("notepad").Run()

        With Sys.WaitProcess("notepad", 5000)
            If .Exists = True Then
                .Validate(var_Answer)
                obj_Notepad = .Window("Notepad", "*")
                obj_Notepad.Activate()

                ' The About item's caption is chosen by the OS name read at the start, and the
                ' menu path must match it.
                If str_OSName = "WinNT" Then
                    obj_Notepad.MainMenu.Click("Help|About Notepad...")
                Else
                    obj_Notepad.MainMenu.Click("Help|About Notepad")
                End If

                obj_Notepad.Window("Edit").Click(10, 10)
                obj_Notepad.Close()
            Else
                Log.Error("The ""Notepad"" process was not found.", "Make sure the path was specified correctly in the tested application properties.")
            End If
        End With

        ' Detach before End, because End stops the process at once without the form closing
        ' normally.
        AxEventControl1.DetachFromTestComplete()
        End
    End Sub

    Private Sub AxEventControl1_OnLogError(ByVal sender As System.Object, ByVal e As AxEventControl.ItcControlEvents_OnLogErrorEvent) Handles AxEventControl1.OnLogError
        e.logParams.StrEx = "This message has been edited in the OnLogError procedure. All messages with Lowest priority is locked."
        ' Only errors logged with priority 100 are locked, and every error keeps the replaced
        ' extended text.
        If e.logParams.Priority = 100 Then e.logParams.Locked = True
    End Sub

    Private Sub AxEventControl1_OnLogMessage(ByVal sender As System.Object, ByVal e As AxEventControl.ItcControlEvents_OnLogMessageEvent) Handles AxEventControl1.OnLogMessage
        ' Every message is forced unlocked and its priority is set to 300, whatever the caller
        ' passed.
        e.logParams.Locked = False
        e.logParams.Str = e.logParams.Str + "!"
        e.logParams.StrEx = "This message has been edited in the OnLogMessage procedure"
        e.logParams.Priority = 300
    End Sub

    Private Sub AxEventControl1_OnStopTest(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AxEventControl1.OnStopTest
        MessageBox.Show("This message has been displayed from the OnStopTest event handler")
    End Sub

    Private Sub AxEventControl1_OnUnexpectedWindow(ByVal sender As System.Object, ByVal e As AxEventControl.ItcControlEvents_OnUnexpectedWindowEvent) Handles AxEventControl1.OnUnexpectedWindow
        ' The host's own entry for the window is locked and replaced by a picture entry before the
        ' window is closed.
        e.logParams.Locked = True
        Log.Picture(e.window, "Window image", "This image was added to TestLog from the OnUnexpectedWindow procedure")
        e.window.Close()
    End Sub

    Private Sub AxEventControl1_OnValidateEvent(ByVal sender As System.Object, ByVal e As AxEventControl.ItcControlEvents_OnValidateEvent) Handles AxEventControl1.OnValidate
        Log.Message("Validating object: " + e.obj.Name)
    End Sub
End Class
