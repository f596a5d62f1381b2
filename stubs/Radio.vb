' The stand-in radio, not the real one: it answers on standard input and output as the radio
' answers on its end of the cable (radio.sh joins them to a pseudo-terminal).
' Arguments: the password (up to 6 digits) and the memory image file (1008 bytes).
Module Radio
    ReadOnly Key As Byte() = {&H2, &H43, &H37, &H30, &H31, &H52, &H41, &H44} ' 02 and "C701RAD"
    ReadOnly Cable As IO.Stream = Console.OpenStandardInput()
    ReadOnly Reply As IO.Stream = Console.OpenStandardOutput()
    Dim Pending As Task(Of Integer), One(0) As Byte
    Dim Memory(1007) As Byte, Password(5) As Byte, ImageFile As String

    ' The next byte from the cable, or -1 when none comes within ms milliseconds.
    Function NextByte(Optional ms As Integer = 500) As Integer
        If Pending Is Nothing Then Pending = Cable.ReadAsync(One, 0, 1)
        If Not Pending.Wait(ms) Then Return -1
        If Pending.Result = 0 Then End ' the cable is gone
        Pending = Nothing
        Return One(0)
    End Function

    ' n more bytes after the first, or Nothing when the cable goes quiet.
    Function Frame(first As Byte, n As Integer) As Byte()
        Dim f(n) As Byte
        f(0) = first
        For i = 1 To n
            Dim b = NextByte()
            If b < 0 Then Return Nothing
            f(i) = b
        Next
        Return f
    End Function

    Sub Answer(ParamArray bytes() As Byte)
        Reply.Write(bytes, 0, bytes.Length)
        Reply.Flush()
    End Sub

    Sub Main(args() As String)
        For i = 0 To 5
            Password(i) = If(i < args(0).Length, CByte(Val(args(0)(i))), &HFF)
        Next
        ImageFile = args(1)
        If IO.File.Exists(ImageFile) Then
            Memory = IO.File.ReadAllBytes(ImageFile)
        Else
            For i = 0 To 1007 : Memory(i) = &HFF : Next
            IO.File.WriteAllBytes(ImageFile, Memory)
        End If
        Dim Last(7) As Byte, Programming As Boolean
        Do
            Dim b As Byte = NextByte(-1)
            If Not Programming Then ' idle: only the key is answered
                Array.Copy(Last, 1, Last, 0, 7)
                Last(7) = b
                Programming = Last.SequenceEqual(Key)
                If Programming Then Answer(&H6)
                Continue Do
            End If
            Dim f As Byte()
            Select Case b
                Case &H2 ' a lone 02 asks for the ident; the whole key starts the session again
                    Dim c = NextByte(30)
                    If c < 0 Then
                        Answer(Key)
                    Else
                        f = Frame(c, 6)
                        If f IsNot Nothing AndAlso f.SequenceEqual(Key.Skip(1)) Then Answer(&H6)
                    End If
                Case &H5
                    Answer(Password)
                Case &H6
                    Answer(&H6)
                Case &H52, &H57 ' 52 hi lo n: read n bytes; 57 hi lo n and n bytes: store them
                    f = Frame(b, 3)
                    If f Is Nothing Then Continue Do
                    Dim adr = f(1) * 256 + f(2), n = f(3)
                    If adr + n > 1008 Then Continue Do
                    If b = &H52 Then
                        Answer(New Byte() {&H57, f(1), f(2), f(3)}.Concat(Memory.Skip(adr).Take(n)).ToArray())
                    Else
                        Dim data = Frame(0, n)
                        If data Is Nothing Then Continue Do
                        Array.Copy(data, 1, Memory, adr, n)
                        IO.File.WriteAllBytes(ImageFile, Memory)
                        Answer(&H6)
                    End If
                Case &H62
                    Answer(&H6)
                    Programming = False
            End Select
        Loop
    End Sub
End Module
