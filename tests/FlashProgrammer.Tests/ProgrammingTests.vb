''' <summary>
''' Program, Verify and Program + Verify against the instrument stand-in on /dev/ttyUSB0.
''' </summary>
Public Class ProgrammingTests

    ''' <summary>
    ''' The progress line of the form, such as "1.5 di 7.4 KB".
    ''' </summary>
    Private Shared Function Kilobytes(ByVal done As Long, ByVal size As Long) As String
        ' Both figures are divided by 1024 and formatted with one decimal in the invariant
        ' culture, so the separator is a dot whatever the thread's culture. For example, 1536 of
        ' 7578 gives "1.5 di 7.4 KB".
        Return (done / 1024).ToString("0.0", Globalization.CultureInfo.InvariantCulture) & " di " &
               (size / 1024).ToString("0.0", Globalization.CultureInfo.InvariantCulture) & " KB"
    End Function

    <Theory>
    <InlineData("text.S37", "3"c)>
    <InlineData("text.S19", "1"c)>
    Public Sub Program_TextFirmware_WritesItsData(name As String, type As Char)
        ' Data gives 3000 bytes at contiguous addresses from &H1000. The bootloader's "END  "
        ' saves the programmed bytes in address order, so the saved image must equal these bytes
        ' exactly.
        Dim bytes = Data(10)
        Dim firmware = Save(name, SRecords(bytes, type))
        Dim form = Start()
        Choose(form, firmware)
        ' Record is attached before the click, so it collects every text the label shows during
        ' the job.
        Dim progress = Record(form.LblMemoryAddress)
        form.BtnProgram.PerformClick()
        Assert.Equal("Firmware programming completed...", form.LblStatus.Text)
        Assert.Equal("Congratulations  :-)", form.LblNoSwitchOff.Text)
        Assert.Equal("100% Completed", form.LblPercent.Text)
        Dim size = New IO.FileInfo(firmware).Length
        ' The last progress text must reach the full file length, so every character of the file,
        ' line ends included, is counted as sent.
        Assert.Contains(Kilobytes(size, size), progress)
        Assert.Equal(bytes, Image())
        form.Close()
    End Sub

    <Fact>
    Public Sub Program_PagedFirmware_WritesTheFile()
        ' Two full pages and a short last one
        Dim bytes = Data(11)
        Dim form = Start()
        ' 3000 raw bytes make pages 0 and 1 of 1024 bytes and a last page of 952. The bootloader
        ' stores each page at its number × 1024, so the image starts at address 0.
        Choose(form, SaveBinary("paged.BIN", bytes))
        form.BtnProgram.PerformClick()
        Assert.Equal("Firmware programming completed...", form.LblStatus.Text)
        Assert.Equal(bytes, Image())
        form.Close()
    End Sub

    <Fact>
    Public Sub Program_EmptyPagedFirmware_CannotStart()
        Dim form = Start()
        Choose(form, SaveBinary("empty.BIN", {}))
        ' A message box would wait for its user: it is closed so that the job ends
        Dim boxes As New Timer With {.Interval = 100}
        AddHandler boxes.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm").ToList()
                                       box.Close()
                                   Next
                               End Sub
        boxes.Start()
        form.BtnProgram.PerformClick()
        boxes.Stop()
        Assert.Equal("Aborted operation...", form.LblStatus.Text)
        Assert.Equal("Unable to start procedure!", form.LblNoSwitchOff.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub Verify_PassesForTheProgrammedFirmware_AndFailsForAnother()
        Dim form = Start()
        ' The bootloader's VERIF only compares data with its flash. The first file therefore
        ' passes right after being programmed, while Data(13) differs and is refused.
        Choose(form, SaveBinary("verify.BIN", Data(12)))
        form.BtnProgram.PerformClick()
        form.BtnVerify.PerformClick()
        Assert.Equal("Firmware verifying completed...", form.LblStatus.Text)

        Choose(form, SaveBinary("other.BIN", Data(13)))
        form.BtnVerify.PerformClick()
        Assert.Equal("Aborted operation...", form.LblStatus.Text)
        Assert.Equal("Err. 01... Firmware verifying failed...", form.LblNoSwitchOff.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub ProgramVerify_ProgramsAndVerifiesInOneGo()
        Dim bytes = Data(14)
        Dim form = Start()
        Choose(form, Save("both.S37", SRecords(bytes, "3"c)))
        ' LblStatus ends on the programming text, so only the recorded history can show that the
        ' verify step ran.
        Dim status = Record(form.LblStatus)
        form.BtnProgramVerify.PerformClick()
        Assert.Contains("Verifying in progress...", status)
        Assert.Equal("Firmware programming completed...", form.LblStatus.Text)
        Assert.Equal(bytes, Image())
        form.Close()
    End Sub

    <Fact>
    Public Sub Program_LineWithAWrongChecksumOrTooLong_Fails()
        Dim form = Start()
        Choose(form, Save("spoilt.S37", Spoil(SRecords(Data(15), "3"c), 5)))
        form.BtnProgram.PerformClick()
        Assert.Equal("Aborted operation...", form.LblStatus.Text)
        Assert.Equal("Err. 01... Programming failed...", form.LblNoSwitchOff.Text)

        ' Records of 60 bytes make lines of 134 characters, more than a line may hold
        Choose(form, Save("long.S37", SRecords(Data(15, 120), "3"c, 60)))
        form.BtnProgram.PerformClick()
        Assert.Equal("Aborted operation...", form.LblStatus.Text)
        Assert.Equal("Err. 06... Programming failed...", form.LblNoSwitchOff.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub Program_WithNoInstrumentAnswering_TriesBothSpeeds()
        Dim form = Start()
        Choose(form, Save("alone.S37", SRecords(Data(16, 64), "3"c)))
        LockPort(form, "COM7")
        form.BtnProgram.PerformClick()
        Assert.Equal("Aborted operation...", form.LblStatus.Text)
        Assert.Equal("Instrument not detected!", form.LblNoSwitchOff.Text)
        ' The locked port COM7 never answers, and the test expects the port to be left at 9600
        ' after the search.
        Assert.Equal(9600, form.SerialPort1.BaudRate)
        form.Close()
    End Sub

    <Theory>
    <InlineData("lines.HEX")>
    <InlineData("lines.SW2")>
    Public Sub Program_HexFirmware_WritesItsData(name As String)
        Dim bytes = Data(17)
        Dim firmware = Save(name, IntelHex(bytes))
        Dim form = Start()
        Choose(form, firmware)
        Dim progress = Record(form.LblMemoryAddress)
        ' The start time is taken so the test can prove that the form stops waiting as soon as the
        ' instrument answers.
        Dim started = Now
        form.BtnProgram.PerformClick()
        ' The countdown gives 20 s to turn the instrument on; it answers at once
        Assert.True(Now - started < TimeSpan.FromSeconds(10))
        Assert.Equal("Firmware programming completed...", form.LblStatus.Text)
        ' SW22Programmer counts each line plus 2 for its CR LF against the file's length. The
        ' first text must show 0, and more than two distinct texts prove the progress moved during
        ' the job.
        Assert.Equal(Kilobytes(0, New IO.FileInfo(firmware).Length), progress(0))
        Assert.True(progress.Distinct.Count > 2)
        Assert.Equal(bytes, Image())
        form.Close()
    End Sub

    <Fact>
    Public Sub Program_HexFirmware_Errors()
        Dim form = Start()
        ' Each refused line gets "#" CR LF back. SW22Programmer sends it four times in all, then
        ' sets Verifing_Error, which the form reports as a verify failure.
        Choose(form, Save("spoilt.HEX", Spoil(IntelHex(Data(18)), 5)))
        form.BtnProgram.PerformClick()
        Assert.Equal("Aborted operation...", form.LblStatus.Text)
        Assert.Equal("Firmware verifying failed...", form.LblNoSwitchOff.Text)

        Dim gone = Save("gone.HEX", IntelHex(Data(19, 16)))
        Choose(form, gone)
        ' The file is deleted after the choice, so SW22Programmer's read fails, it finds no lines
        ' and reports Not_Available.
        IO.File.Delete(gone)
        form.BtnProgram.PerformClick()
        Assert.Equal("Firmware not available...", form.LblNoSwitchOff.Text)
        form.Close()
    End Sub

End Class
