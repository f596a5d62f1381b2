<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The jobs as a user runs them, through Form1's buttons, against the stand-in radio that
' tests/run starts (its port, password and memory image come in RADIO_PORT, RADIO_PASSWORD
' and RADIO_IMAGE; RADIO_STUB is radio.sh, which starts another).
Public Class JobTests
    ''' <summary>
    ''' These values come from tests/run and are read once for each test-class instance.
    ''' </summary>
    ReadOnly Port As String = Environment.GetEnvironmentVariable("RADIO_PORT")
    ReadOnly PassWord As String = Environment.GetEnvironmentVariable("RADIO_PASSWORD")
    ReadOnly Image As String = Environment.GetEnvironmentVariable("RADIO_IMAGE")
    ''' <summary>
    ''' This is the application's default Form1, so every test shares it, the module arrays and the
    ''' port. That is why parallel runs are disabled above.
    ''' </summary>
    ReadOnly Form As Form1 = Global.Analog1.My.MyProject.Forms.Form1

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts with the port and password
    ''' restored. The first Show runs Form1_Load and, with it, CommandLoad.
    ''' </summary>
    Sub New()
        Form.Show()
        Form.COMStatus.Text = Port
        Form.TextBox1.Text = PassWord
    End Sub

    Function Press(b As Button) As String
        ' PerformClick runs the handler to its end on this thread, so the label already holds that
        ' job's result.
        b.PerformClick()
        Return Form.LabelResult.Text
    End Function

    ' A ReadData row (slot) or the radio's block for that slot: 57 hi lo 08 and the 8 bytes.
    Function Row(slot As Integer) As Byte()
        Return Enumerable.Range(0, 12).Select(Function(j) ReadData(slot, j)).ToArray()
    End Function
    Function Block(slot As Integer) As Byte()
        ' Slot 5 is address 0 and each slot is 8 bytes further on. Slot 38 gives 264, which is hi
        ' 1 and lo 8 (the 52 01 08 08 checked below). Slot 130 gives 1000, so its block ends at
        ' byte 1007.
        Dim adr = 8 * (slot - 5)
        Return New Byte() {&H57, adr \ 256, adr Mod 256, 8}.Concat(IO.File.ReadAllBytes(Image).Skip(adr).Take(8)).ToArray()
    End Function

    <Fact>
    Sub StartSetsUpThePortAndTheCommands()
        With Form.SerialPort1
            Assert.Equal({9600, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, True, True},
                         {.BaudRate, .Parity, .DataBits, .StopBits, .DtrEnable, .RtsEnable})
        End With
        Assert.Equal({&H2, &H43, &H37, &H30, &H31, &H52, &H41, &H44}, Enumerable.Range(0, 8).Select(Function(j) CInt(WriteBuf(1, j))))
        Assert.Equal(7, ComD(1))
        Assert.Equal({&H52, &H1, &H8, &H8}, Enumerable.Range(0, 4).Select(Function(j) CInt(WriteBuf(38, j))))
        Assert.Equal(3, ComD(38))
    End Sub

    <Fact>
    Sub ALastTokenOfAnotherLengthLeavesComD()
        ' The last token here is one character long, and ComD(4) is expected to stay 0.
        StrData(4, "05 05 5")
        Assert.Equal(0, ComD(4))
    End Sub

    <Fact>
    Sub ThePortDialogListsTheRadioAndChoosesIt()
        Dim dialog = Global.Analog1.My.MyProject.Forms.Form3
        dialog.Show()
        ' Single fails if the system lists the port more than once or not at all.
        Dim radio = dialog.GroupBox1.Controls.OfType(Of RadioButton).Single(Function(b) b.Text = Port)
        Assert.True(radio.Enabled)
        radio.Checked = True
        ' Clearing the label first proves that OK is what writes the port back.
        Form.COMStatus.Text = ""
        dialog.ButtonOK.PerformClick()
        Assert.Equal(Port, Form.COMStatus.Text)
    End Sub

    <Fact>
    Sub ReadFillsReadDataWithTheRadiosMemory()
        Assert.Equal("Read.", Press(Form.ButtonRead))
        For slot = 5 To 130
            Assert.Equal(Block(slot), Row(slot))
        Next
    End Sub

    <Fact>
    Sub AWrongPasswordOrKeyReadsNothing()
        ' Flipping a byte makes row 5 differ from the radio's memory, so any read that copied data
        ' would show up as a change.
        ReadData(5, 4) = ReadData(5, 4) Xor &HFF
        Dim before = Row(5)
        For Each wrong In {PassWord & "0", "H777H"}
            Form.TextBox1.Text = wrong
            Assert.Equal("Wrong password.", Press(Form.ButtonRead))
        Next
        Assert.Equal(before, Row(5))
        Form.TextBox1.Text = PassWord
        WriteBuf(1, 7) = 0
        Try
            Assert.Equal("The radio does not answer.", Press(Form.ButtonRead))
        Finally
            CommandLoad()
        End Try
        Assert.Equal(before, Row(5))
    End Sub

    <Fact>
    Sub WriteStoresTheChangedBytesAndAWrongPasswordNone()
        Assert.Equal("Read.", Press(Form.ButtonRead))
        For Each slot In {5, 38, 130}
            ReadData(slot, 4) = ReadData(slot, 4) Xor &H5A
            ' This changes the first, a middle and the last slot, including byte 4 and the last
            ' data byte of each row.
            ReadData(slot, 11) = slot
        Next
        Dim written = Enumerable.Range(5, 126).Select(AddressOf Row).ToList()
        Assert.Equal("Written.", Press(Form.ButtonWrite))
        Assert.Equal("Read.", Press(Form.ButtonRead))
        Assert.Equal(written, Enumerable.Range(5, 126).Select(AddressOf Row))
        Assert.Equal(written, Enumerable.Range(5, 126).Select(AddressOf Block))

        ReadData(38, 4) = ReadData(38, 4) Xor &HFF
        Form.TextBox1.Text = ""
        Assert.Equal("Wrong password.", Press(Form.ButtonWrite))
        Assert.Equal(written, Enumerable.Range(5, 126).Select(AddressOf Block))
    End Sub

    ' Writes to a stand-in radio of its own on a second port, which gets the signal (STOP: it
    ' falls silent; TERM: it goes, as when the cable is pulled) once block n is written.
    Function WriteUntil(signal As String, n As Integer) As String
        Dim image = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Dim bar = Global.Analog1.My.MyProject.Forms.Form2.ProgressBar1, done As New Threading.ManualResetEventSlim
        ' The command's output is used as the id that is passed to kill.
        Dim id = Run(Environment.GetEnvironmentVariable("RADIO_STUB"), $"start /dev/ttyUSB1 {PassWord} {image}")
        bar.Value = 0
        Dim radio = Task.Run(Sub()
                                 ' Waiting stops when block n is reached, or when the write has
                                 ' already ended.
                                 Threading.SpinWait.SpinUntil(Function() bar.Value >= n OrElse done.IsSet)
                                 Run("kill", $"-{signal} {id}")
                                 ' If the write has not ended within 10 seconds of the signal, the
                                 ' radio is continued so that the job can finish.
                                 If Not done.Wait(10000) Then Run("kill", $"-CONT {id}")
                             End Sub)
        Form.COMStatus.Text = "/dev/ttyUSB1"
        Try
            Return Press(Form.ButtonWrite)
        Finally
            ' Setting done before waiting ends the spin even when the bar never reached n.
            done.Set()
            radio.Wait()
            Run("kill", id)
            ' A stopped process acts on TERM only once it is continued.
            Run("kill", $"-CONT {id}")
            IO.File.Delete(image)
        End Try
    End Function
    Function Run(program As String, args As String) As String
        Dim p = Process.Start(New ProcessStartInfo(program, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading to the end before WaitForExit keeps a full output pipe from blocking the child.
        Dim output = p.StandardOutput.ReadToEnd().Trim()
        p.WaitForExit()
        Return output
    End Function

    <Fact>
    Sub AWriteFailsWhenTheRadioFallsSilentOrGoesAway()
        Assert.Equal("Read.", Press(Form.ButtonRead))
        ' When the radio falls silent, WriteData is expected to return False. When it goes away,
        ' the write is expected to throw, which gives the message with a colon.
        Assert.Equal("Write failed.", WriteUntil("STOP", 60))
        Assert.StartsWith("Write failed: ", WriteUntil("TERM", 60))
    End Sub

    <Fact>
    Sub SaveWritesTheModelKeyAndEachBlockInHex()
        Assert.Equal("Read.", Press(Form.ButtonRead))
        Dim file = IO.Path.GetTempFileName()
        File_Save(file)
        Dim lines = IO.File.ReadAllLines(file)
        IO.File.Delete(file)
        ' There are 127 lines: the model key, then one line for each of slots 5 to 130.
        Assert.Equal(127, lines.Length)
        Assert.Equal("C701RAD", lines(0))
        For slot = 5 To 130
            Assert.Equal(String.Concat(Block(slot).Select(Function(b) b.ToString("X2") & " ")), lines(slot - 4))
        Next
    End Sub
End Class
