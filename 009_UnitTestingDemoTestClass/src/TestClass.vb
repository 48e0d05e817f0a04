''' <summary>
''' TestingClass runs arithmetic checks against one NumTestClass instance, while NumTestClass keeps
''' a single integer that its setter and arithmetic methods change in place and also carries its own
''' self-checks. Each check sets the number first, then applies operations and compares the result
''' with an expected value. A failed check throws Exception and a passed check simply returns. Form1
''' registers both types with TestComplete.UnitTesting.AddClasses.
''' </summary>
Public Class TestingClass

    ''' <summary>
    ''' Both checks share this instance, but each one calls SetNumber before anything else, so
    ''' neither depends on the order in which they run.
    ''' </summary>
    Private TheNumTestClass As NumTestClass

    Public Sub New()
        MyBase.New()

        TheNumTestClass = New NumTestClass()
    End Sub

    Public Sub Check_Inc_Dec()
        TheNumTestClass.SetNumber(19)

        TheNumTestClass.Inc10()
        TheNumTestClass.Dec5()

        Dim e As Integer

        e = 24

        ' Expected 24 comes from 19 + 10 - 5.
        If TheNumTestClass.GetNumber() <> e Then
            Throw New Exception("Failed to test the Inc and Dec functions.")
        End If
    End Sub

    Public Sub Check_Multiply()
        TheNumTestClass.SetNumber(24)

        TheNumTestClass.Multiply(79)

        Dim e As Integer

        e = 1896

        If TheNumTestClass.GetNumber() <> e Then
            Throw New Exception("Failed to test the Multiply function (24 * 79).")
        End If

        TheNumTestClass.SetNumber(101)

        TheNumTestClass.Multiply(35)

        e = 3535

        If TheNumTestClass.GetNumber() <> e Then
            Throw New Exception("Failed to test the Multiply function (101 * 35).")
        End If
    End Sub

End Class


Public Class NumTestClass

    Private ANumber As Integer

    Public Sub New()
        MyBase.New()

        ' Holds 1 until SetNumber is called.
        ANumber = 1
    End Sub

    Public Sub SetNumber(ByVal NewNumber As Integer)
        ANumber = NewNumber
    End Sub

    Public Function GetNumber() As Integer
        Return ANumber
    End Function

    Public Sub Inc10()
        ANumber = ANumber + 10
    End Sub

    Public Sub Dec5()
        ANumber = ANumber - 5
    End Sub

    Public Sub Multiply(ByVal Multiplier As Integer)
        ANumber = ANumber * Multiplier
    End Sub

    Public Sub ShowNum()
        MessageBox.Show("ANumber is: " + ANumber.ToString())
    End Sub

    Public Sub ThrowException()
        ' Math.Sin(0) is 0, so the / division yields Double infinity and CInt throws
        ' OverflowException, which leaves ANumber unchanged.
        ANumber = CInt(5 / CInt(Math.Sin(0)))
    End Sub

    Public Sub Test_Inc_Dec()
        SetNumber(1)

        Inc10()
        Dec5()

        Dim e As Integer

        e = 6

        ' Expected 6 comes from 1 + 10 - 5.
        If GetNumber() <> e Then
            Throw New Exception("Failed to test the Inc and Dec functions.")
        End If
    End Sub

    Public Sub Test_Multiply()
        SetNumber(1)

        Multiply(7)

        Dim e As Integer

        e = 7

        If GetNumber() <> e Then
            Throw New Exception("Failed to test the Multiply function (1 * 7).")
        End If

        SetNumber(3)

        Multiply(18)

        e = 54

        If GetNumber() <> e Then
            Throw New Exception("Failed to test the Multiply function (3 * 18).")
        End If
    End Sub

End Class
