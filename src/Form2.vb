' Shows the progress of a read or a write.
Public Class Form2
    Inherits Form
    Friend WithEvents ProgressBar1 As New ProgressBar With {.Location = New Point(12, 12), .Size = New Size(260, 23)}

    Public Sub New()
        Text = "Analog1"
        ClientSize = New Size(284, 47)
        Controls.Add(ProgressBar1)
    End Sub
End Class
