Imports TestComplete

Partial Public Class Form1

    ''' <summary>
    ''' Building the form also registers both test classes with TestComplete unit testing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        TestComplete.UnitTesting.AddClasses(New Type() {GetType(NumTestClass), _
                                                        GetType(TestingClass)})
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Closes all forms and ends the message loop.
        Application.Exit()
    End Sub
End Class
