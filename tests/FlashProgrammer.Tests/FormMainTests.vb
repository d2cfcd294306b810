Imports System.Globalization

''' <summary>
''' The window's own jobs: start, firmware choice, port menu and close.
''' </summary>
Public Class FormMainTests

    ''' <summary>
    ''' Each InlineData row runs the test under that culture, so the expected texts assume the form
    ''' picks its language from the thread's CurrentCulture when it starts.
    ''' </summary>
    <Theory>
    <InlineData("en-US", "not available...", "Not connected...", "Select an Ixdezo firmware...")>
    <InlineData("it-IT", "non disponibile...", "Disconnesso...", "Selezionare un firmware Ixdezo...")>
    Public Sub Start_ShowsTitleAndIdlePromptsInTheUsersLanguage(culture As String, noFirmware As String, status As String, prompt As String)
        ' The thread's culture is saved here and put back in Finally, even when an assert fails,
        ' so that later tests, which expect the English texts, don't inherit the it-IT culture.
        Dim userCulture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(culture)
        Try
            Dim form = Start()
            Dim info = Flash_Programmer.My.Application.Info
            ' The title is followed by three spaces and only the Major and Minor parts of the
            ' version, so the build and revision numbers never appear in the label.
            Assert.Equal(info.Title & "   " & info.Version.Major & "." & info.Version.Minor, form.LblTitle.Text)
            Assert.Equal(noFirmware, form.LblRev.Text)
            ' The idle prompts follow once the 2 s that Init_Porta holds the labels for are over
            Pump(2.5)
            Assert.Equal(status, form.LblStatus.Text)
            Assert.Equal(prompt, form.LblNoSwitchOff.Text)
            form.Close()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = userCulture
        End Try
    End Sub

    <Fact>
    Public Sub CommandLine_TakesAFirmwareOfAKnownType()
        ' A firmware of a known type given on the command line is loaded as if chosen, and LblRev
        ' shows only its file name, not its folder.
        Dim firmware = Save("command.S37", SRecords(Data(1, 64), "3"c))
        Dim form = Start(firmware)
        Assert.Equal("command.S37", form.LblRev.Text)
        form.Close()

        ' Two cases are ignored: a .txt file that exists but has an unknown type, and an .S37 path
        ' that doesn't exist. Both leave the "not available" text.
        For Each ignored In {Save("command.txt", "S0"), firmware & ".missing.S37"}
            form = Start(ignored)
            Assert.Equal("not available...", form.LblRev.Text)
            form.Close()
        Next

        ' An .LA8 file is for another program: the window closes at once
        form = Start(Save("command.LA8", ""))
        ' Pump gives the message loop half a second to carry out the close before Visible is read.
        Pump(0.5)
        Assert.False(form.Visible)
    End Sub

    <Fact>
    Public Sub FirmwareDialog_ShowsTheChoiceAndOpensInTheLastFolderAfterARestart()
        Dim firmware = Save("dialog.S37", SRecords(Data(2, 64), "3"c))
        Dim form = Start()
        ' Choose calls OnFileOk directly, so the form reacts as if the dialog had returned this
        ' file without ever showing the dialog.
        Choose(form, firmware)
        Assert.Equal("dialog.S37", form.LblRev.Text)
        form.Close()
        ' Saving and then reloading the settings imitates a restart, so the next form can find the
        ' folder only in the persisted settings and not in memory.
        Flash_Programmer.My.Settings.Save()
        Flash_Programmer.My.Settings.Reload()

        form = Start()
        Dim folder As String = Nothing
        ' The handler is registered before the click because Click opens the dialog modally and
        ' doesn't return until it closes. The timer's tick runs on the dialog's message loop,
        ' reads InitialDirectory and closes the dialog.
        WhenShown("DialogForm", Sub(dialog)
                                    folder = form.OpenFile.InitialDirectory
                                    dialog.Close()
                                End Sub)
        Click(form.LblRev)
        Assert.Equal(IO.Path.GetDirectoryName(firmware), folder)
        form.Close()
    End Sub

    <Fact>
    Public Sub HexFirmware_OffersOnlyProgram()
        Dim form = Start()
        Choose(form, Save("only.HEX", IntelHex(Data(3, 16))))
        ' The pause lets the form finish updating its buttons and prompt after the choice.
        ' Choosing an .S37 afterwards shows that the hidden buttons come back.
        Pump(1.5)
        Assert.False(form.BtnVerify.Visible)
        Assert.False(form.BtnProgramVerify.Visible)
        Assert.Equal("Make sure the device is turn off...", form.LblNoSwitchOff.Text)

        Choose(form, Save("again.S37", SRecords(Data(3, 16), "3"c)))
        Pump(1.5)
        Assert.True(form.BtnVerify.Visible)
        Assert.Equal("Activate Bootload function on the instrument...", form.LblNoSwitchOff.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub PortMenu_OffersAutoAndShowsTheChoice()
        Dim form = Start()
        ' One click is expected to show the panel and also drop the list open, with AUTO as its
        ' first item.
        form.BtnSerialPort.PerformClick()
        Assert.True(form.PnlSerialPort.Visible)
        Assert.Equal("AUTO", form.CmbSerialPort.Items(0))
        Assert.True(form.CmbSerialPort.DroppedDown)

        ' Closing the drop-down is expected to hide the panel again and put the selected item on
        ' the button.
        form.CmbSerialPort.DroppedDown = False
        Assert.False(form.PnlSerialPort.Visible)
        Assert.Equal("AUTO", form.BtnSerialPort.Text)

        LockPort(form, "COM7")
        Assert.Equal("COM7", form.BtnSerialPort.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub Buttons_WithoutFirmware_Abort()
        ' A fresh form is started for each button, so the abort left by one click can't affect the
        ' next one.
        For Each button In {Function(f As FormMain) f.BtnProgram, Function(f As FormMain) f.BtnVerify, Function(f As FormMain) f.BtnProgramVerify}
            Dim form = Start()
            button(form).PerformClick()
            Assert.Equal("Aborted operation...", form.LblStatus.Text)
            Assert.Equal("No selected firmware!", form.LblNoSwitchOff.Text)
            form.Close()
        Next
    End Sub

    <Fact>
    Public Sub Close_ClosesTheWindow()
        Dim form = Start()
        form.BtnClose.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub Close_WhileProgramming_AsksFirst_AndThePortMenuStaysShut()
        Dim form = Start()
        Choose(form, Save("waiting.HEX", IntelHex(Data(4, 16))))
        ' No instrument answers on a port that does not exist, so the job waits for it
        LockPort(form, "COM7")
        Dim menuShown As Boolean, answers As String = Nothing
        ' BtnProgram.PerformClick doesn't return until the job ends, so the menu and close clicks
        ' must come from a timer tick on the message loop that runs while the form waits. The
        ' timer stops first, so the tick runs only once.
        Dim timer As New Timer With {.Interval = 500}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   form.BtnSerialPort.PerformClick()
                                   menuShown = form.PnlSerialPort.Visible
                                   form.BtnClose.PerformClick()
                               End Sub
        ' The handler records the box's button texts in order and expects exactly Yes then No.
        ' Clicking Yes must both end the waiting job and close the form before PerformClick
        ' returns.
        WhenShown("MessageBoxForm", Sub(box)
                                        answers = String.Concat(box.Controls.OfType(Of Button).Select(Function(b) b.Text))
                                        box.Controls.OfType(Of Button).First(Function(b) b.Text.Contains("Yes")).PerformClick()
                                    End Sub)
        timer.Start()
        form.BtnProgram.PerformClick()
        Assert.False(menuShown)
        Assert.Equal("YesNo", answers)
        Assert.True(form.IsDisposed)
    End Sub

End Class
