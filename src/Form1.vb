' The main window: the port, the password, and the read, write and save buttons.
Public Class Form1
    Inherits Form
    Friend WithEvents SerialPort1 As New IO.Ports.SerialPort
    Friend WithEvents ButtonPort As New Button With {.Text = "Port...", .Location = New Point(12, 12)}
    Friend WithEvents COMStatus As New Label With {.Location = New Point(100, 17), .AutoSize = True}
    Friend WithEvents Label1 As New Label With {.Text = "Password", .Location = New Point(12, 50), .AutoSize = True}
    Friend WithEvents TextBox1 As New TextBox With {.Location = New Point(100, 47), .MaxLength = 6}
    Friend WithEvents ButtonRead As New Button With {.Text = "Read", .Location = New Point(12, 85)}
    Friend WithEvents ButtonWrite As New Button With {.Text = "Write", .Location = New Point(100, 85)}
    Friend WithEvents ButtonSave As New Button With {.Text = "Save...", .Location = New Point(188, 85)}
    Friend WithEvents LabelResult As New Label With {.Location = New Point(12, 125), .AutoSize = True}
    Friend WithEvents SaveFileDialog1 As New SaveFileDialog

    Public Sub New()
        Text = "Analog1"
        ClientSize = New Size(290, 160)
        Controls.AddRange({ButtonPort, COMStatus, Label1, TextBox1, ButtonRead, ButtonWrite, ButtonSave, LabelResult})
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This order is what the tests check once the form has loaded: the port at 9600 8N1 with
        ' DTR and RTS on, and WriteBuf(1) holding 02 "C701RAD" with ComD(1) = 7.
        UART_Init()
        CommandLoad()
    End Sub

    Private Sub ButtonPort_Click(sender As Object, e As EventArgs) Handles ButtonPort.Click
        Form3.ShowDialog()
    End Sub

    ' Opens the port in COMStatus and starts the radio; goes on only when the password matched.
    Private Function StartRadio() As Boolean
        ' Any exception from setting the name or opening the port reaches the caller's Catch. The
        ' caller's Finally then closes the port and hides Form2.
        SerialPort1.PortName = COMStatus.Text
        SerialPort1.Open()
        ' OrElse means SendStart runs only after Connect succeeded, and PassWordFlag is looked at
        ' only once both calls returned True.
        If Not Connect() OrElse Not SendStart() Then
            LabelResult.Text = "The radio does not answer."
        ElseIf Not PassWordFlag Then
            LabelResult.Text = "Wrong password."
        Else
            ' The read or write then runs on this same thread without a message loop, so Refresh
            ' paints the reset bar before the work starts.
            Form2.ProgressBar1.Value = 0
            Form2.Show()
            Form2.Refresh()
            Return True
        End If
        ' Every failure returns with the port still open and leaves closing it to the caller.
        Return False
    End Function

    Private Sub ButtonRead_Click(sender As Object, e As EventArgs) Handles ButtonRead.Click
        Try
            If Not StartRadio() Then Exit Sub
            ' ReadFQData fills only CopyReadData. Rows are copied into ReadData only on success,
            ' so a failed or partial read leaves ReadData as it was.
            If ReadFQData(5, 130) Then
                For i = 5 To 130
                    For j = 0 To 11
                        ReadData(i, j) = CopyReadData(i, j)
                    Next j
                Next i
                LabelResult.Text = "Read."
            Else
                LabelResult.Text = "Read failed."
            End If
        Catch ex As Exception
            LabelResult.Text = "Read failed: " & ex.Message
        Finally
            ' Finally also runs after the Exit Sub above, so the port is closed and Form2 hidden
            ' on every path, a wrong password included.
            SerialPort1.Close()
            Form2.Hide()
        End Try
    End Sub

    Private Sub ButtonWrite_Click(sender As Object, e As EventArgs) Handles ButtonWrite.Click
        Try
            If Not StartRadio() Then Exit Sub
            LabelResult.Text = If(WriteData(5, 130), "Written.", "Write failed.")
        Catch ex As Exception
            LabelResult.Text = "Write failed: " & ex.Message
        Finally
            SerialPort1.Close()
            Form2.Hide()
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' This needs no port: it writes whatever ReadData holds now.
            File_Save(SaveFileDialog1.FileName)
            LabelResult.Text = "Saved."
        End If
    End Sub
End Class
