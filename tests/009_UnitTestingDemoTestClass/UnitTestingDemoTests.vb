Imports TestComplete
Imports UnitTestingDemo.TestClass

Public Class UnitTestingDemoTests

    <Fact>
    Public Sub FormRegistersClassesAndTheirUnitTestsRun()
        ' The form is created before the registry is read, so any classes registered while it is
        ' built are visible to the assertions that follow.
        Dim form As New Form1()
        Assert.Contains(GetType(NumTestClass), UnitTesting.Classes)
        Assert.Contains(GetType(TestingClass), UnitTesting.Classes)
        ' Run takes a semicolon-separated list of Class.Method names and returns one line per
        ' entry, in the same order. A thrown exception becomes "failed:" followed by its type name
        ' and message.
        Dim lines = UnitTesting.Run("TestingClass.Check_Inc_Dec;TestingClass.Check_Multiply;NumTestClass.Test_Inc_Dec;NumTestClass.Test_Multiply;NumTestClass.ThrowException")
        Assert.Equal(New String() {
            "TestingClass.Check_Inc_Dec: passed",
            "TestingClass.Check_Multiply: passed",
            "NumTestClass.Test_Inc_Dec: passed",
            "NumTestClass.Test_Multiply: passed",
            "NumTestClass.ThrowException: failed: OverflowException: Arithmetic operation resulted in an overflow."}, lines.ToArray())
        form.Dispose()
    End Sub

    <Fact>
    Public Sub MultiplyKeepsTheProduct()
        Dim n As New NumTestClass()
        n.SetNumber(24)
        n.Multiply(79)
        ' 24 × 79 = 1896, so Multiply replaces the stored number with the product.
        Assert.Equal(1896, n.GetNumber())
    End Sub

    <Fact>
    Public Sub CloseButtonEndsTheMessageLoop()
        Dim form As New Form1()
        ' The click is raised from Shown so it happens inside the message loop that
        ' Application.Run starts; otherwise Run would keep blocking.
        AddHandler form.Shown, Sub() CType(form.Controls("btnClose"), Button).PerformClick()
        Application.Run(form)
        ' Either disposal or a hidden form counts as the loop having ended.
        Assert.True(form.IsDisposed OrElse Not form.Visible)
    End Sub
End Class
