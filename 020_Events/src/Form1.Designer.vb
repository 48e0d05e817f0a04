Partial Class Form1
#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents AxEventControl1 As AxEventControl.AxEventControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.label1 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.AxEventControl1 = New AxEventControl.AxEventControl
        CType(Me.AxEventControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'label1
        '
        Me.label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.label1.Location = New System.Drawing.Point(0, 0)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(320, 56)
        Me.label1.TabIndex = 5
        Me.label1.Text = "The sample demonstrates how events are processed in TestComplete (OnLogMessage, O" & _
            "nLogError, OnValidate, OnUnexpectedWindow, OnStopTest)."
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(119, 79)
        Me.Button1.Name = "Button1"
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Execute"
        '
        'AxEventControl1
        '
        Me.AxEventControl1.Enabled = True
        Me.AxEventControl1.Location = New System.Drawing.Point(240, 72)
        Me.AxEventControl1.Name = "AxEventControl1"
        Me.AxEventControl1.OcxState = CType(resources.GetObject("AxEventControl1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxEventControl1.Size = New System.Drawing.Size(24, 24)
        Me.AxEventControl1.TabIndex = 6
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(320, 109)
        Me.Controls.Add(Me.AxEventControl1)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.Button1)
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.AxEventControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
