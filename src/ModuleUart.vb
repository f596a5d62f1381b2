' Runs a serial-port exchange with a device and saves data rows to a text file. CommandLoad builds
' the byte commands into WriteBuf: row 1 is the key frame, rows 2–4 are single bytes and rows
' 5–130 are 4-byte read commands. CommandLoad also sets TIMEREAD, which every wait loop uses, so
' it must run before Connect, SendStart, ReadFQData or WriteData. Each exchange discards both
' buffers, writes a frame, polls BytesToRead in 10 ms steps up to TIMEREAD times, and reads the
' reply into the shared RRW array, while ReadFQData and WriteData also tune the shared RWLatency
' delay.
Imports System.IO
Imports System.IO.Ports
Module Module1_UartAgreememt
    ''' <summary>
    ''' Number of 10 ms polls a wait loop makes before giving up, so 50 is about half a second.
    ''' While it is still zero, every wait loop times out after its first poll.
    ''' </summary>
    Public TIMEREAD As Long '读取时间
    Public MSCOMMFlag As Boolean    ' 串口使用标记 True 在使用，False 没用
    Public ActivePortButton As RadioButton  ' 选择端口
    ''' <summary>
    ''' Sets 9600 baud, 8 data bits, no parity and one stop bit, with DTR and RTS asserted. It does
    ''' not set PortName and does not open the port.
    ''' </summary>
    Sub UART_Init()
        With Form1.SerialPort1
            .BaudRate = 9600 '波特率设置
            .Parity = IO.Ports.Parity.None '校验位设置
            .DataBits = 8 '数据位设置
            .StopBits = IO.Ports.StopBits.One '停止位设置
            .DtrEnable = True
            .RtsEnable = True
        End With
    End Sub
    ''' <summary>
    ''' Every button in Form3.GroupBox1 is cast to RadioButton, so that group must hold only radio
    ''' buttons. A button ends up enabled only if its text matches a port name the system reports
    ''' and that port can be opened. SerialPort1 is left closed, with PortName set to the last port
    ''' tested.
    ''' </summary>
    Sub Get_PortName()
        Dim portName() As String
        Dim s As String
        For Each Ctl As RadioButton In Form3.GroupBox1.Controls
            Ctl.Enabled = False
        Next
        portName = SerialPort.GetPortNames() '读取所有可用的串口
        For Each s In portName
            For Each Ctl As RadioButton In Form3.GroupBox1.Controls
                If Ctl.Text = s Then
                    Try
                        ' A port that is still open cannot have its PortName changed, so it is
                        ' closed first.
                        If Form1.SerialPort1.IsOpen Then Form1.SerialPort1.Close()
                        Form1.SerialPort1.PortName = s
                        Ctl.Enabled = True
                        ' The trial open is what proves the port usable. If it throws, the Catch
                        ' disables the button again.
                        Form1.SerialPort1.Open()
                        Form1.SerialPort1.Close()
                    Catch ex As Exception
                        Ctl.Enabled = False
                    End Try
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Copies the text of the checked button to the COMStatus label. If no button is checked, the
    ''' label keeps its old text. PortName is not changed here.
    ''' </summary>
    Sub Set_comport()
        For Each Ctl As RadioButton In Form3.GroupBox1.Controls
            If Ctl.Checked = True Then
                Form1.COMStatus.Text = Ctl.Text
            End If
        Next Ctl
    End Sub
    Sub CommandLoad() '指令装载
        Dim i As Integer
        Dim A1 As String, A2 As String, A3 As String     ' 指令
        Dim A4 As String, A5 As String, A6 As String, AA As String  ' 指令
        Dim S(6) As String, KeyStr As String, tmpStr As String
        Dim AdrW As Integer, n As Integer   ' 地址 读入的数据
        TIMEREAD = 50 '作用：初始化超时时间读取间隔时间
        '第一组数据
        KeyStr = "C701RAD"   '第一组指令
        ' Each character of the key is turned into its ASCII code in hex, so row 1 becomes "02"
        ' followed by seven hex bytes. That is eight bytes in total, which is what Connect sends.
        For i = 0 To 6
            S(i) = Mid(KeyStr, i + 1, 1)
        Next i
        A1 = Hex(Asc(S(0))) ' 第0位转换成16进制
        A2 = Hex(Asc(S(1))) ' 第1位转换成16进制
        A3 = Hex(Asc(S(2))) ' 第2位转换成16进制
        A4 = Hex(Asc(S(3))) ' 第3位转换成16进制
        A5 = Hex(Asc(S(4))) ' 第4位转换成16进制
        A6 = Hex(Asc(S(5))) ' 第5位转换成16进制
        AA = Hex(Asc(S(6))) ' 第6位转换成16进制
        tmpStr = Trim("02" + Space(1) + A1 + Space(1) + A2 + Space(1) + A3 + Space(1) + A4 + Space(1) + A5 + Space(1) + A6 + Space(1) + AA)
        StrData(1, tmpStr)
        StrData(2, "02")
        StrData(3, "06")
        StrData(4, "05")
        ' Builds 126 read commands, "52", the address high byte, the address low byte, then "08",
        ' and stores each in row 5 + AdrW \ 8. For example, AdrW = 8 gives "52 00 08 08" in row 6,
        ' and AdrW = 1000 gives "52 03 E8 08" in row 130.
        For AdrW = 0 To 1000 Step 8
            tmpStr = "52 " + ToHexByte(AdrW \ 256) + Space(1) + ToHexByte(AdrW Mod 256) + Space(1) + "08"
            n = 5 + AdrW \ 8
            StrData(n, tmpStr)
        Next AdrW
    End Sub
    ''' <summary>
    ''' Parses two-digit hex tokens separated by single spaces into WriteBuf(P, 0), WriteBuf(P, 1)
    ''' and so on. For example, "52 03 E8 08" stores &amp;H52, &amp;H03, &amp;HE8 and &amp;H08 at
    ''' indexes 0 to 3.
    ''' </summary>
    Sub StrData(P As Integer, S As String) '————把00 FF  FF 02   05 变数组 (5,长度，数据，校验)
        '将命令串转换为单字节串
        '将空格消掉组成单字节串
        Dim i As Integer
        Dim n As Integer
        Dim T As String
        Dim tmpValue As Integer
        T = Trim(S)
        i = -1
        Do
            n = InStr(T, " ")
            Select Case n
                ' No space is left, so this is the last token. If it is not exactly two
                ' characters, the sub exits early and ComD(P) keeps its previous value.
                Case 0  '最后一个数
                    If Len(T) = 2 Then
                        tmpValue = Val("&H" & T)
                        i = i + 1
                        WriteBuf(P, i) = tmpValue
                    Else
                        Exit Sub
                    End If
                ' A space at position 3 means the next token is two characters long. The parsed
                ' part is cut off and the rest is trimmed before the next pass.
                Case 3
                    tmpValue = Val("&H" & Mid(T, 1, 2))
                    i = i + 1
                    WriteBuf(P, i) = tmpValue
                    T = Trim(Mid(T, n + 1, Len(T) - n))
            End Select
        Loop Until n = 0
        ' i holds the index of the last byte written, so a four-byte command stores 3 here.
        ComD(P) = i        '规定指令长度=字节数
    End Sub
    ''' <summary>
    ''' Sends the eight key bytes from WriteBuf row 1 up to three times. It returns True as soon as
    ''' a reply whose first byte is 6 arrives, and False after three failed tries.
    ''' </summary>
    Function Connect() As Boolean  '确定不停电空中下载功能，

        Dim j As Integer, k As Long, mn As Long, n As Integer
        Dim KeyByte(7) As Byte
        Connect = True      '开始屏蔽
        PassWordFlag = True
        ' An RWLatency above 400 ms is reset to 30 before the session starts.
        If RWLatency > 400 Then RWLatency = 30
        For n = 0 To 2
            For j = 0 To 7
                KeyByte(j) = WriteBuf(1, j)
            Next j
            Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
            Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
            Form1.SerialPort1.Write(KeyByte, 0, 8) '写数据
            Sleep(20)
            k = 0
            Do
                k = k + 1
                mn = Form1.SerialPort1.BytesToRead
                Sleep(10)
            Loop Until k > TIMEREAD Or mn = 1
            If k <= TIMEREAD Then
                RRW = Nothing
                ReDim RRW(Form1.SerialPort1.BytesToRead - 1) '
                Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据
                If RRW(0) = &H6 Then Return True '如果密码正确，则返回的数据应该为6。
            End If     'if  k<timeread then
        Next
        Return False
    End Function
    ''' <summary>
    ''' Runs three single-byte steps using WriteBuf rows 2, 3 and 4. The first reply, at least 8
    ''' bytes, is read and discarded. The second reply must be the single byte 6. The third reply
    ''' must be 6 bytes, and it is compared with Form1.TextBox1.Text. A mismatch only clears
    ''' PassWordFlag; the function still returns True.
    ''' </summary>
    Function SendStart() As Boolean
        '20141216 release
        '目的，在连接的基础上，发指令C701RAD 利用返回字符串确定密码验证是否成功
        Dim i As Integer, k As Long, j As Integer
        Dim KeyByte(6) As Byte, AcomByte(0) As Byte, NComByte(0) As Byte, EEByte(0) As Byte
        Dim SS As String
        '发送之前必须要发一次
        'C701RAD已经连接
        MiMa = True
        SS = ""
        '串口密码字符串已经是了
        For i = 0 To 6
            KeyByte(i) = WriteBuf(1, i)
        Next i
        AcomByte(0) = WriteBuf(2, 0)  'a
        NComByte(0) = WriteBuf(3, 0)  'n
        EEByte(0) = WriteBuf(4, 0)    'e
        Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
        Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
        Form1.SerialPort1.Write(AcomByte, 0, 1) '写串口密码a
        Sleep(20)

        k = 0
        Do
            k = k + 1
            Sleep(10)
        Loop Until k > TIMEREAD Or Form1.SerialPort1.BytesToRead >= 8
        If k > TIMEREAD Then Return False
        RRW = Nothing
        ReDim RRW(Form1.SerialPort1.BytesToRead - 1) '
        Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据
        Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
        Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
        Form1.SerialPort1.Write(NComByte, 0, 1) '写串口密码n
        Sleep(20)
        k = 0
        Do
            k = k + 1
            Sleep(10)
        Loop Until k > TIMEREAD Or Form1.SerialPort1.BytesToRead = 1
        If k > TIMEREAD Then Return False
        RRW = Nothing
        ReDim RRW(Form1.SerialPort1.BytesToRead - 1) '
        Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据
        If RRW(0) <> &H6 Then Return False
        '——密码验证← 06  (表示密码验证正确)

        '射频RF输入数据（伪字节序列） ————FE 02    06

        Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
        Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
        Form1.SerialPort1.Write(EEByte, 0, 1) '写串口密码e

        Sleep(20)
        k = 0
        Do
            Sleep(10)
            k = k + 1
        Loop Until k > TIMEREAD Or Form1.SerialPort1.BytesToRead = 6  ' 20130930串口密码通过返回6个字节，记录程序
        If k > TIMEREAD Then Return False
        RRW = Nothing
        ReDim RRW(Form1.SerialPort1.BytesToRead - 1) '
        Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据

        ' Each returned byte is passed through MCodeREAD and the results are joined with every
        ' space removed, so the comparison with the text box ignores spacing.
        SS = "" : j = UBound(RRW)
        For i = 0 To j
            SS = Replace(SS + MCodeREAD(RRW(i)), " ", "")
        Next
        If SS = Form1.TextBox1.Text Then PassWordFlag = True Else PassWordFlag = False
        Return True '
    End Function

    ''' <summary>
    ''' Always returns two uppercase hex digits, for example 5 gives "05" and &amp;HE8 gives "E8". A
    ''' value above 255 raises an overflow when it is passed in.
    ''' </summary>
    Public Function ToHexByte(n As Byte) As String
        ToHexByte = Hex(n)
        If n < &H10 Then ToHexByte = "0" & ToHexByte
    End Function
    ''' <summary>
    ''' Reads rows A to B, using each row's 4-byte command from WriteBuf, and copies the first 12
    ''' reply bytes into CopyReadData(i, 0..11). The progress bar maximum is B − A + 1.
    ''' </summary>
    Function ReadFQData(A As Integer, B As Integer) As Boolean '读多组数据，地址A---B，用CopyReadData
        Dim i As Integer, j As Integer
        Dim k As Long
        Dim CommByte(3) As Byte, OneByte(0) As Byte
        '$$$$$从C000-CFFF读数据，默认密码password()都是0，可省去FFFFFFFF的发送
        OneByte(0) = &H6
        Form2.ProgressBar1.Maximum = B - A + 1 '赋值进度栏，初始化，最大值，最小值----
        Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
        Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
        Form1.SerialPort1.Write(OneByte, 0, 1) '写串口密码
        Sleep(RWLatency) '
        k = 0
        Do
            k = k + 1
            Sleep(10)
        Loop Until k > TIMEREAD Or Form1.SerialPort1.BytesToRead >= 1
        ' Adaptive delay: a timeout adds 25 ms and fails the call, a reply on the first poll
        ' lowers the delay by 10 ms while it is above 14, and more than 50 polls raise it by 15
        ' ms. For example, 30 ms with an immediate reply becomes 20 ms for the next frame.
        If k > TIMEREAD Then RWLatency = RWLatency + 25 : Return False
        If k = 1 And RWLatency > 14 Then
            RWLatency = RWLatency - 10
        ElseIf k > 50 Then
            RWLatency = RWLatency + 15
        End If
        RRW = Nothing
        ReDim RRW(Form1.SerialPort1.BytesToRead - 1)
        Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据
        If RRW(0) = 6 Then
        Else
            Return False '
        End If
        For i = A To B '给相应的数组元素赋值
            For j = 0 To 3
                CommByte(j) = WriteBuf(i, j)
            Next j
            Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
            Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
            MSCOMMFlag = False
            ' No ReceivedBytesThreshold: Mono's setter throws, and the loop below polls
            ' BytesToRead directly.
            Form1.SerialPort1.Write(CommByte, 0, 4) '写串口密码
            Sleep(RWLatency) '
            k = 0
            Do
                k = k + 1
                Sleep(10)
            Loop Until k > TIMEREAD Or Form1.SerialPort1.BytesToRead >= 12
            If k > TIMEREAD Then RWLatency = RWLatency + 25 : Return False
            If k = 1 And RWLatency > 14 Then
                RWLatency = RWLatency - 10
            ElseIf k > 50 Then
                RWLatency = RWLatency + 15
            End If
            RRW = Nothing
            ReDim RRW(Form1.SerialPort1.BytesToRead - 1) '
            Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据
            For j = 0 To 11
                CopyReadData(i, j) = RRW(j)
            Next j
            '赋值进度栏，初始化，最大值，最小值----
            Form2.ProgressBar1.Value += 1 '---第i次赋值第i个值
        Next i
        Dim StrTmp(0) As Byte
        ' A single closing byte ends the session, and whatever is already pending is read into
        ' RRW.
        StrTmp(0) = &H62
        Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
        Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
        Form1.SerialPort1.Write(StrTmp, 0, 1) '
        Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '

        Return True
    End Function
    ''' <summary>
    ''' Sends rows A to B of ReadData back to the device as 12-byte frames. Byte 0 is always 87, and
    ''' bytes 1 to 11 come from ReadData(i, 1..11). Before the loop starts, it calls WRITEMIMA and
    ''' waits for a 6 handshake.
    ''' </summary>
    Function WriteData(A As Integer, B As Integer) As Boolean
        Dim WriteCount As Integer
        Dim LL As Integer
        Dim j As Integer, k As Long, i As Integer, s_j As Byte, x As Integer, KG As Integer
        Dim CommByte(3) As Byte, TWMM(11) As Byte, KK As String, OneByte(0) As Byte
        Dim MCcode() As Byte
        '$$$$$$////地址不是连续的
        WRITEMIMA() 'C1 00   C100 C0F8  只对NF4 NF8有用
        OneByte(0) = &H6
        Form2.ProgressBar1.Maximum = B - A + 1 '赋值进度栏，初始化，最大值，最小值----
        ' No ReceivedBytesThreshold: Mono's setter throws, and the loops below poll BytesToRead
        ' directly.
        Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
        Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
        Form1.SerialPort1.Write(OneByte, 0, 1) '写串口密码----
        Sleep(RWLatency) '
        k = 0
        Do
            k = k + 1
            Sleep(10)
        Loop Until k > TIMEREAD Or Form1.SerialPort1.BytesToRead = 1
        If k > TIMEREAD Then RWLatency = RWLatency + 25 : Return False
        If k = 1 And RWLatency > 14 Then
            RWLatency = RWLatency - 10
        ElseIf k > 50 Then
            RWLatency = RWLatency + 15
        End If
        RRW = Nothing
        ReDim RRW(Form1.SerialPort1.BytesToRead - 1)
        Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据
        If RRW(0) = 6 Then
        Else
            Return False
        End If
        For i = A To B   '给相应的数组元素赋值
            TWMM(0) = 87
            For j = 1 To 11
                TWMM(j) = ReadData(i, j)
            Next j
            KK = ""
            For j = 1 To 3
                ' The row's bytes 1 to 3 follow &H52 in the read-back command below, so a written
                ' block can be read back and checked.
                CommByte(j) = ReadData(i, j)
            Next j
            s_j = 0
' Retry point for the current row. s_j counts the sends, and a timeout fails the whole call only
' once more than two sends have been made.
SS:
            s_j = s_j + 1
            Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
            Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
            Form1.SerialPort1.Write(TWMM, 0, 12) '写串口密码
            Sleep(RWLatency) '
            k = 0
            Do
                k = k + 1
                Sleep(10)
                LL = Form1.SerialPort1.BytesToRead
            Loop Until k > TIMEREAD Or LL = 1
            If k > TIMEREAD Then
                If s_j > 2 Then RWLatency = RWLatency + 25 : Return False
                ' A timeout sends this block again.
                GoTo SS  ' 重复指令
            End If
            If k = 1 And RWLatency > 14 Then
                RWLatency = RWLatency - 10
            ElseIf k > 50 Then
                RWLatency = RWLatency + 15
            End If
            ReDim MCcode(Form1.SerialPort1.BytesToRead - 1)
            Form1.SerialPort1.Read(MCcode, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据
            WriteCount = WriteCount + 1
            ' WriteCount counts every frame sent, including frames sent again. Only the 3rd to
            ' 34th acknowledgements are checked and read back. Other frames are accepted without
            ' looking at the reply byte.
            If WriteCount > 2 And WriteCount < 35 Then  ' 由于第一次C0开始写工程缓冲，事实上写IAP缓冲第二次开始   20130610 也需要编程
                Select Case MCcode(0)
                    Case 6   '——写正确编程结果← 06 在至多5次写入内上正确编程.正确时INTZ=MCcode[0]=06
                        For KG = 1 To 1           ' 验证 20140224
                            CommByte(0) = &H52
                            Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
                            Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
                            Form1.SerialPort1.Write(CommByte, 0, 4) '
                            Sleep(20)
                            KK = Array_string(CommByte, 0, 4)
                            k = 0
                            Do
                                k = k + 1
                                Sleep(10)
                                LL = Form1.SerialPort1.BytesToRead
                            Loop Until k > 200 Or LL >= 12
                            If LL > 0 Then
                                ReDim MCcode(LL - 1)
                                Form1.SerialPort1.Read(MCcode, 0, Form1.SerialPort1.BytesToRead) '从input buffer中读取数据
                            Else
                                KK = "error"
                            End If
                            If LL = 12 Then
                                For x = 1 To 11
                                    If MCcode(x) <> TWMM(x) Then
                                        ' A mismatch jumps to SS, which sends this block again.
                                        Sleep(20) : GoTo SS
                                    End If
                                Next x
                                Exit For
                            End If
                        Next KG
                    Case Else
                        GoTo SS
                End Select  '   Next
            End If
            ' A row that needed more than one send ends the call with False here, after that row
            ' was accepted.
            If s_j >= 2 Then Return False
            Form2.ProgressBar1.Value += 1 '进度栏进一位
        Next i

        Dim StrTmp(0) As Byte  ' 串口密码是从串口缓冲重新读取数据，全部重新读取
        StrTmp(0) = &H62
        Form1.SerialPort1.DiscardOutBuffer() '丢弃输出缓冲区的内容
        Form1.SerialPort1.DiscardInBuffer() '丢弃输入缓冲区的内容
        ' Sends the same closing byte as ReadFQData, then waits 50 ms so the device's last reply
        ' can be read.
        Form1.SerialPort1.Write(StrTmp, 0, 1) ' 退出IAP
        Sleep(50)

        Form1.SerialPort1.Read(RRW, 0, Form1.SerialPort1.BytesToRead) '
        KK = Array_string(RRW, 0, Form1.SerialPort1.BytesToRead)
        Return True
    End Function


    ''' <summary>
    ''' Joins bytes from index p1 up to p2 − 1 as space-separated hex. For example, {&amp;H52, 0, 8,
    ''' 8} with p1 = 0 and p2 = 4 gives "52 00 08 08".
    ''' </summary>
    Public Function Array_string(A() As Byte, p1 As Integer, p2 As Integer) As String
        Dim S As String, b As Integer
        S = ""
        For b = p1 To p2 - 1
            S = S & " " & ToHexByte(A(b))
        Next b
        Return Trim(S)
    End Function
End Module


Module Y_File_Save
    ''' <summary>
    ''' Refreshes StrWrite rows 5 to 130 from ReadData, then writes the DatFirstName header and
    ''' those 126 lines. The StreamWriter creates the file, replacing any existing one.
    ''' </summary>
    Public Sub File_Save(FileName As String) '保存文件
        Dim Tmpcount As Integer
        SaveDatachang(5, 130)
        Dim SW As StreamWriter '写流实例化
        SW = New StreamWriter(FileName) '创建
        SW.WriteLine(DatFirstName)  '写文件头
        SW.Flush() '刷新流
        For Tmpcount = 5 To 130 '写入数据
            SW.WriteLine(StrWrite(Tmpcount)) '添加指令到datafile文 件
            SW.Flush()
        Next Tmpcount
        SW.Close() '关闭
    End Sub
    ''' <summary>
    ''' Each line holds the 12 bytes ReadData(i, 0..11) as hex, each followed by a space, so every
    ''' line ends with a trailing space, for example "57 00 08 ... 1F ".
    ''' </summary>
    Public Sub SaveDatachang(A As Integer, B As Integer)
        Dim StrTmp As String
        Dim i As Integer, j As Integer
        For i = A To B '给相应的数组元素赋值
            StrTmp = ""
            For j = 0 To 11
                StrTmp = StrTmp & ToHexByte(ReadData(i, j)) & Space(1)
            Next j
            StrWrite(i) = StrTmp
        Next i
    End Sub


End Module
