''' <summary>
''' Small borderless window telling the user to wait while a long operation runs.
''' </summary>
Public Class FormWait
    Inherits System.Windows.Forms.Form

    Private LabelWait As Label

    Public Sub New()
        MyBase.New()
        LabelWait = New Label
        LabelWait.Dock = DockStyle.Fill
        LabelWait.TextAlign = ContentAlignment.MiddleCenter
        LabelWait.Text = "Please wait..."
        Me.Controls.Add(LabelWait)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(240, 80)
        Me.Text = Application.ProductName
    End Sub

End Class
