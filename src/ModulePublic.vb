' The state that ModuleUart.vb shares with the forms.
Module Module_Public
    Public WriteBuf(130, 7) As Byte      ' 指令: slots 1 to 130, filled by CommandLoad
    Public ComD(130) As Integer          ' 指令长度 (bytes minus one)
    Public RRW() As Byte                 ' the last bytes read from the port
    Public ReadData(130, 11) As Byte     ' the radio's memory, rows 5 to 130: 57 hi lo 08 and 8 bytes
    Public CopyReadData(130, 11) As Byte ' what ReadFQData reads; ReadData only once it succeeded
    Public StrWrite(130) As String       ' the file's rows
    Public DatFirstName As String = "C701RAD" ' the file's first line: the model key
    Public PassWordFlag As Boolean       ' True when TextBox1 matched the radio's password
    Public MiMa As Boolean
    Public RWLatency As Integer = 30     ' ms to wait after a command

    Sub Sleep(ms As Integer)
        Threading.Thread.Sleep(ms)
    End Sub

    ' The character of a password byte: 0 to 9 give "0" to "9"; any other byte is an unset
    ' place and gives " ", which SendStart drops.
    Function MCodeREAD(b As Byte) As String
        If b <= 9 Then Return CStr(b)
        Return " "
    End Function

    ' Only the NF4 and NF8 models keep a password block (C100/C0F8). This model's memory is
    ' 0 to 1007, so there is nothing to write here.
    Sub WRITEMIMA()
    End Sub
End Module
