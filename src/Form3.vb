' Chooses the port: one RadioButton for each port the system lists.
Public Class Form3
    Inherits Form
    Friend WithEvents GroupBox1 As New GroupBox With {.Text = "Port", .Location = New Point(12, 12), .AutoSize = True}
    Friend WithEvents ButtonOK As New Button With {.Text = "OK"}

    Public Sub New()
        Text = "Port"
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Controls.AddRange({GroupBox1, ButtonOK})
        AcceptButton = ButtonOK
    End Sub

    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Clearing first keeps a second load from adding each port again.
        GroupBox1.Controls.Clear()
        For Each s In IO.Ports.SerialPort.GetPortNames()
            ' The Y position comes from the buttons already added: the first is at 20, the second
            ' at 44, the third at 68.
            GroupBox1.Controls.Add(New RadioButton With {.Text = s, .AutoSize = True, .Location = New Point(10, 20 + 24 * GroupBox1.Controls.Count)})
        Next
        Get_PortName()
        ' This runs after the auto-sized group has grown to fit all the buttons, so OK sits 10
        ' pixels below the last one.
        ButtonOK.Location = New Point(12, GroupBox1.Bottom + 10)
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Set_comport()
        Close()
    End Sub
End Class
