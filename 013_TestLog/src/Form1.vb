Imports FensaRex.TestComplete.Connect

Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The project path is built from the current working directory, not the executable's folder,
    ''' so the app must be started where ..\TCProject\Test Log.pjs resolves.
    ''' </summary>
    Private Sub button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Any failure in RunTest, TestLog or StopTest jumps to err_, stops the runner and shows
        ' the error text; the form then stays open.
        On Error GoTo err_
        ' Open "Test Log_VBNET_VBScript" TestComplete project and run the Test Log test
        RunTest("TestLog", "Test Log_VBNET_VBScript", System.Environment.CurrentDirectory & "\..\TCProject\Test Log.pjs")

        TestLog()

        ' Stop the test
        StopTest()
        End

' Reached only on error, because End above ends the process on success.
err_:
        ' Stop the test
        Runner.Stop()
        MsgBox(Err.Description)
    End Sub
    ''' <summary>
    ''' Must run after RunTest and before StopTest, since every call here posts to the running
    ''' test's log.
    ''' </summary>
    Sub TestLog()

        Dim VarArray, Node, Obj, Root, desktopPicture, oldformat

        ' Post a message
        Log.Message("A message")

        ' Post a warning
        Log.Warning("A warning")

        ' Post an error
        Log.Error("An error")

        ' Post an event
        Log.Event("An event")


        ' Explain what's the message is about by using expanded descriptions
        ' Post a message with an expanded description
        Log.Message("A message", "An expanded message")

        ' Post a warning with an expanded description
        Log.Warning("A warning", "An expanded warning")

        ' Post an error with an expanded description
        Log.Error("An error", "An expanded error")

        ' Post an event with an expanded description
        Log.Event("An event", "An expanded event")


        ' Creating tree of log folders 
        ' Check if TestComplete 3 Compatibility Plug-in is installed
        If BuiltIn.IsPluginInstalled("TestComplete 3 Compatibility Plug-in") Then

            ' Each CreateNode must be matched by a CloseNode; this node stays open until the
            ' second CloseNode below.
            Log.CreateNode("First folder")
            Log.CreateNode("Another level folder", "", 400, 2)

            ' Logging messages with different icons and priorities
            ' Post a message with the "Information" icon and minimal "Priority level"
            Log.Message("A message", "A message with priority = pmLowest", 100)

            ' Post a warning with the "Warning" icon and low "Priority level"
            Log.Warning("A warning", "A warning with priority = pmLower", 200)

            ' Post a message with the "Information" icon and normal "Priority level"
            Log.Message("A message", "A message with priority = pmNormal", 300)

            ' Post an error with the "Error" icon and high "Priority level"
            Log.Error("An error", "An error with priority = pmHigher", 400)

            ' Post an event with the "Event" icon and maximum "Priority level"
            Log.Event("An event", "An event with priority = pmHighest", 500)
            ' Closes "Another level folder", so the pictures below land in "First folder".
            Log.CloseNode()

            ' Logging images
            ' Post a screenshot of the desktop
            Log.Picture(Sys.Desktop.Picture(0, 0, 100, 100), "Sys.Desktop.Picture(0, 0, 100, 100)")

            ' Post a screenshot of the desktop region around the mouse cursor
            ' Add a description to the "Comment" field
            Log.Picture(Sys.Desktop.PictureUnderMouse(40, 40), "Sys.Desktop.PictureUnderMouse", "A rectangle with the mouse cursor in the centre")
            ' Closes "First folder", so "Second folder" is created at the top level.
            Log.CloseNode()

            ' Creating another tree of folders
            Log.CreateNode("Second folder", "", 400, 1)
            ' The CreateVariantArray function is used here to make the code VBScript compatible
            VarArray = BuiltIn.CreateVariantArray(0, 0)
            VarArray(0) = Log.ErrCount
            ' RGB(192, 0, 0) and RGB(255, 255, 0) are the same dark red and yellow used as
            ' FontColor and BackColor in the other branch.
            Log.Message(Utilities.Format("Error Count = %d", VarArray), "", 300, 0, RGB(192, 0, 0), rgb(255,255,0))
            VarArray(0) = Log.WrnCount
            Log.Message(Utilities.Format("Warning Count = %d", VarArray), "", 300, 0, RGB(192, 0, 0), rgb(255,255,0))
            VarArray(0) = Log.EvnCount
            Log.Message(Utilities.Format("Event Count = %d", VarArray), "", 300, 0, RGB(192, 0, 0), rgb(255,255,0))
            VarArray(0) = Log.ImgCount
            Log.Message(Utilities.Format("Image Count = %d", VarArray), "", 300, 0, RGB(192, 0, 0), rgb(255,255,0))
            VarArray(0) = Log.MsgCount
            Log.Message(Utilities.Format("Message Count = %d", VarArray), "", 300, 0, RGB(192, 0, 0), rgb(255,255,0))
            Log.CloseNode()
        Else

            ' The following code displays messages in old log format
            ' Create custom formatting attributes and save them to a local variable 
            ' Note that the changes made to style properties of an attributes object
            ' take effect only after you assign it to the Attributes property of a node!
            oldformat = Log.CreateNewAttributes
            oldformat.Bold = True

            ' Create a log folder
            Root = Log.CreateFolder("First folder", "Use folders to group similiar fragments of log mesages")

            ' Pass the oldformat attributes to the CreateFolder function using
            ' the Attributes parameter
            ' The default attributes are used for folders whose Attributes parameters is omitted
            Node = Log.CreateFolder("Second folder", "", 100, oldformat)
            ' "Another level folder" is created with italic instead of bold.
            oldformat.Bold = False
            oldformat.Italic = True
            ' Create another log folder
            Obj = Log.CreateFolder("Another level folder", "", 300, oldformat, Root)

            ' From here until the matching PopLogFolder, entries go into "First folder".
            Log.PushLogFolder(Root)

            ' Post a screenshot of the desktop
            Log.Picture(Sys.Desktop.Picture(0, 0, 100, 100), "Sys.Desktop.Picture(0, 0, 100, 100)")

            ' Post a screenshot of the desktop region around the mouse cursor
            ' Add a description to the "Comment" field
            Log.Picture(Sys.Desktop.PictureUnderMouse(40, 40), "Sys.Desktop.PictureUnderMouse", "A rectangle with the mouse cursor in the centre")

            ' Obj was created with Root as its parent, so this nests one level deeper.
            Log.PushLogFolder(Obj)

            ' Logging messages with different icons and priorities
            ' Post a message with the "Information" icon and minimal "Priority level"
            Log.Message("A message", "A message with priority = pmLowest", 100)

            ' Post a warning with the "Warning" icon and low "Priority level"
            Log.Warning("A warning", "A warning with priority = pmLower", 200)

            ' Post a message with the "Information" icon and normal "Priority level"
            Log.Message("A message", "A message with priority = pmNormal", 300)

            ' Post an error with the "Error" icon and high "Priority level"
            Log.Error("An error", "An error with priority = pmHigher", 400)

            ' Post an event with the "Event" icon and maximum "Priority level"
            Log.Event("An event", "An event with priority = pmHighest", 500)
            ' Two pops match the two pushes, so the priority 9 message goes to the top level.
            Log.PopLogFolder
            Log.PopLogFolder

            ' Posting informational messages with different priorities
            ' Post a message with a priority used as a tag
            Log.Message("A message", "Priority = 9 (Can be used as a tag)", 9)

            oldformat.Italic = False
            oldformat.FontColor = RGB(192, 0, 0)
            oldformat.BackColor = RGB(255, 255, 0)

            ' A full desktop screenshot, attached to the error, warning and event count messages;
            ' the image and message counts pass 0 instead.
            desktopPicture = Sys.desktop.Picture
            ' Create variant array for the ErrorCount, WarningCount, EventCount (and other) counters
            ' The CreateVariantArray function is used here to make the code VBScript compatible
            VarArray = BuiltIn.CreateVariantArray(0, 0)
            VarArray(0) = Log.ErrCount
            ' The last argument places each count message in "Second folder" without pushing it.
            Log.Message(Utilities.Format("Error Count = %d", VarArray), "", 300, oldformat, desktopPicture, Node)

            VarArray(0) = Log.WrnCount
            Log.Message(Utilities.Format("Warning Count = %d", VarArray), "", 300, oldformat, desktopPicture, Node)
            VarArray(0) = Log.EvnCount
            Log.Message(Utilities.Format("Event Count = %d", VarArray), "", 300, oldformat, desktopPicture, Node)
            VarArray(0) = Log.ImgCount
            Log.Message(Utilities.Format("Image Count = %d", VarArray), "", 300, oldformat, 0, Node)
            VarArray(0) = Log.MsgCount
            Log.Message(Utilities.Format("Message Count = %d", VarArray), "", 300, oldformat, 0, Node)
        End If

    End Sub
End Class
