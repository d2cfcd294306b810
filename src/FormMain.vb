' Flashes and verifies instrument firmware over a serial port from a borderless-style window. A
' file chosen on the command line or in the dialog sets currentFile and is32bit. Each button then
' runs a fixed chain. StartComunication and Connected find the port. Rilevamento, Cancellazione,
' Init_Programmazione, Programmazione, Init_Verify and Fine_Programmazione each send a
' five-character command and wait for an acknowledge byte, while .HEX and .SW2 files go to
' SW22Programmer instead. All waits are busy loops that call Application.DoEvents so the Timer1
' and Timer2 ticks can count down the shared timeoutComPort and timeoutTryAgain fields. The
' programming flag and timeoutMessage decide when the idle TimerApplication tick may reset the
' display, and EndComunication is the common exit that restores the controls and closes the port.
Imports Microsoft.VisualBasic.FileIO
Imports System.Globalization
Imports System.IO.Ports

Public Class FormMain

#Region "Variabili"

    ''' <summary>
    ''' Base stream of SerialPort1, captured right after the port is opened so the button handlers'
    ''' Catch blocks can close it before closing the form.
    ''' </summary>
    Dim portStream As System.IO.Stream
    ''' <summary>
    ''' Remaining Timer2 ticks to wait before a packet is sent again; a failed attempt sets it to 5
    ''' or 10 and Timer2_Tick counts it down to zero.
    ''' </summary>
    Dim timeoutTryAgain As Integer
    ''' <summary>
    ''' Remaining Timer1 ticks for the current wait; every wait loop polls it, and most callers set
    ''' a 100 ms interval first, so a value of 3 means roughly 300 ms.
    ''' </summary>
    Dim timeoutComPort As Integer
    ''' <summary>
    ''' Empty means AUTO, so Connected tries every port; otherwise only the port with this name is
    ''' tried. Set by CmbSerialPort_DropDownClosed and passed to SW22Programmer.
    ''' </summary>
    Dim lockedPort As String
    ''' <summary>
    ''' Full path of the selected firmware; empty means none, which StartComunication and
    ''' Programmazione_SW22 report as an error and the idle tick shows as a prompt.
    ''' </summary>
    Dim currentFile As String
    Dim currentProgram As String
    ''' <summary>
    ''' Denominator for BarValue. It is 100 while idle so BarValue(0) shows 0%, and during a
    ''' transfer it holds the file length in characters (text files) or bytes (binary files).
    ''' </summary>
    Dim programSize As Integer
    ''' <summary>
    ''' False only for .S19 files; Programmazione uses it to read a 4- or 8-character address field
    ''' from each line.
    ''' </summary>
    Dim is32bit As Boolean
    ''' <summary>
    ''' False after Init_Programmazione, true after Init_Verify; it selects the PRG/PLB or VER/VLB
    ''' packet prefixes in Programmazione_715 and the wording of every failure message.
    ''' </summary>
    Dim verify As Boolean
    ''' <summary>
    ''' True from Connected or Programmazione_SW22 until EndComunication. While set, the idle reset
    ''' is skipped, the port list cannot be opened and closing asks for confirmation; clearing it
    ''' ends the SW22 wait loops.
    ''' </summary>
    Dim programming As Boolean
    ''' <summary>
    ''' Keyed by the Italian text, valued in the UI language. Every lookup must use a key exactly as
    ''' added, trailing spaces included, or the indexer throws KeyNotFoundException.
    ''' </summary>
    Dim strToLang As New Dictionary(Of String, String)
    ''' <summary>
    ''' Offset from the cursor to the form location during a drag; Point.Empty means no drag in
    ''' progress.
    ''' </summary>
    Private diffPos As Point = Point.Empty
    ''' <summary>
    ''' Moment after which the idle TimerApplication tick may overwrite status and instructions;
    ''' operations push it 20 s ahead so their final message stays readable.
    ''' </summary>
    Private timeoutMessage As DateTime

#End Region

#Region "Localizzazione"

    ' Inizializza Dizionario e setta la lingua del UI
    Private Sub SetDictionary()

        ' Carica le stringhe della UI
        Dim ln As Integer = 1
        ' Italian is used only when the culture display name contains "Italian"; any other culture
        ' falls back to English (ln = 1).
        If CultureInfo.CurrentCulture.DisplayName.Contains("Italian") Then ln = 0

        ' CODICE
        '   0 - Italiano
        '   1 - Inglese
        Dim it_en, en As New List(Of String)

        ' The two lists are parallel: entry i of it_en pairs with entry i of en, so a new string
        ' must be added to both on the same line or every later translation shifts by one.
        it_en.Add("% Completato") : en.Add("% Completed")
        it_en.Add("non disponibile...") : en.Add("not available...")
        it_en.Add("Selezionare un firmware Ixdezo...") : en.Add("Select an Ixdezo firmware...")
        it_en.Add("Seleziona una funzione... (Programma e/o Verifica)") : en.Add("Select a function... (Program and/or Verify)")
        it_en.Add("Assicurarsi che lo strumento sia spento...") : en.Add("Make sure the device is turn off...")
        it_en.Add("Attivare la funzione di Bootload sullo strumento...") : en.Add("Activate Bootload function on the instrument...")
        it_en.Add("Disconnesso...") : en.Add("Not connected...")
        it_en.Add("Rilevazione strumento in corso...") : en.Add("Instrument detection in progress...")
        it_en.Add("Ancora ") : en.Add("More ")
        it_en.Add(" secondi di tempo per attivare la funzione...") : en.Add(" seconds to activate the function...")
        it_en.Add("Strumento non rilevato!") : en.Add("Instrument not detected!")
        it_en.Add("Porte seriali assenti!") : en.Add("Serial port not found!")
        it_en.Add("Non spegnere o scollegare lo strumento...") : en.Add("Do not turn off or disconnect the instrument...")
        it_en.Add("Nessun firmware selezionato!") : en.Add("No selected firmware!")
        it_en.Add("Operazione interrotta...") : en.Add("Aborted operation...")
        it_en.Add("Congratulazioni  ;-)") : en.Add("Congratulations  :-)")
        it_en.Add("Azzeramento in corso...") : en.Add("Reset in progress...")
        it_en.Add("Avvio programmazione...") : en.Add("Start programming...")
        it_en.Add("Programmazione in corso...") : en.Add("Programming in progress...")
        it_en.Add("Programmazione firmware completata...") : en.Add("Firmware programming completed...")
        it_en.Add("Procedura conclusa...") : en.Add("Procedure completed...")
        it_en.Add("Impossibile avviare la procedura!") : en.Add("Unable to start procedure!")
        it_en.Add("Programmazione fallita... ") : en.Add("Programming failed...")
        it_en.Add("Avvio verifica...") : en.Add("Start verifying...")
        it_en.Add("Verifica in corso...") : en.Add("Verifying in progress...")
        it_en.Add("Verifica firmware completata...") : en.Add("Firmware verifying completed...")
        it_en.Add("Impossibile avviare la verifica!") : en.Add("Unable to start verifying...")
        it_en.Add("Verifica firmware fallita... ") : en.Add("Firmware verifying failed...")
        it_en.Add("Chiudere l'applicazione durante la procedura di aggiornamento potrebbe compromettere il corretto funzionamento dello strumento." & vbNewLine & "Chiudere comunque l'applicazione?") : en.Add("Close the application during the upgrade process might prevent proper operation of the instrument." & vbNewLine & "Close the application anyway?")

        ' AGGIUNGE AL DIZIONARIO
        For i As Integer = 0 To it_en.Count - 1
            ' Column 0 is the Italian key and column ln the shown text, so with ln = 0 each key
            ' maps to itself. Dictionary.Add throws on a repeated key, so every Italian string
            ' must be unique and SetDictionary may run only once.
            Dim lang As String() = New String() {it_en(i), en(i)}
            strToLang.Add(lang(0), lang(ln))
        Next

    End Sub

#End Region

#Region "Init"

    ' Init dati seriali
    Private Sub Init_Porta()
        ' Returns the progress display and SerialPort1 to their defaults. It is called at load, at
        ' the start of Connected, again before the 9600-baud pass, and by Programmazione_SW22; any
        ' exception is swallowed.
        Try
            timeoutMessage = Now.AddSeconds(2)
            ' Cleared here, so every caller that is about to talk to the device sets programming
            ' back to True after this call.
            programming = False
            LblNoSwitchOff.Text = String.Empty
            ' Set before BarValue(0) so the bar is computed against 100 rather than a size left
            ' over from the previous file.
            programSize = 100
            BarValue(0)
            LblPercent.Text = 0 & strToLang("% Completato")
            LblPercent.Visible = False
            LblMemoryAddress.Text = String.Empty

            ' The port must be closed before PortName can be changed; SerialPort throws if it is
            ' assigned while the port is open.
            If SerialPort1.IsOpen Then SerialPort1.Close()
            SerialPort1.PortName = "COM1"
            SerialPort1.BaudRate = 115200
            SerialPort1.DataBits = 8
            SerialPort1.Parity = Parity.None
            SerialPort1.StopBits = StopBits.One
            SerialPort1.Handshake = Handshake.None
            ' Write(String) encodes text with this code page, so the one-character-per-byte
            ' packets built with Chr in Programmazione_715 pass through it.
            SerialPort1.Encoding = System.Text.Encoding.GetEncoding(1252)   ' ANSI
        Catch ex As Exception
        End Try
    End Sub

    ' Init Form
    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any statement that fails is skipped and loading carries on, so a bad command-line path
        ' cannot stop the window from opening.
        On Error Resume Next

        ' Carica la UI in base al run-time
        SetDictionary()

        ' Inizializza il form
        Me.Text = My.Application.Info.ProductName
        ' Only major and minor of the version are shown.
        LblTitle.Text = My.Application.Info.Title & "   " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        LblRev.Text = strToLang("non disponibile...")
        PnlSerialPort.Visible = False
        currentFile = String.Empty
        ' Default until a file is chosen; only an .S19 extension turns it off.
        is32bit = True

        With My.Application
            ' Only the first command-line argument is looked at; further arguments are ignored.
            If .CommandLineArgs.Count > 0 Then

                ' Informazioni file
                Dim redirect As Boolean, BL_only As Boolean
                With .CommandLineArgs
                    ' The extension test is a substring match on the upper-cased path, so .LA688
                    ' and .LA715 are already matched by .LA6 and .LA7; the file must still exist
                    ' before it is taken.
                    Dim sFile = .Item(0)

                    ' Controlla che l'estensione sia corretta (se si procede il percorso è valido)
                    If sFile.ToUpper.Contains(".S37") Or sFile.ToUpper.Contains(".S19") Or sFile.ToUpper.Contains(".BIN") OrElse
                       sFile.ToUpper.Contains(".HEX") Or sFile.ToUpper.Contains(".SW2") OrElse
                       sFile.ToUpper.Contains(".LA6") Or sFile.ToUpper.Contains(".LA7") Or sFile.ToUpper.Contains(".LA8") Or sFile.ToUpper.Contains(".LA9") OrElse
                       sFile.ToUpper.Contains(".KAL") Or sFile.ToUpper.Contains(".A90") OrElse
                       sFile.ToUpper.Contains(".LA688") OrElse
                       sFile.ToUpper.Contains(".LA715") Then

                        ' GetFileInfo does not require the file to exist; a missing file leaves
                        ' currentFile empty and the label at its "not available" text.
                        Dim File As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(sFile)

                        ' Colalza firmware (se il file esiste)
                        If File.Exists = True Then
                            currentFile = File.FullName
                            LblRev.Text = File.Name
                            ' Here the real extension decides. .S19 switches to 16-bit addresses,
                            ' .A90 hands off to a helper program, and .LA8 makes the window close
                            ' at once.
                            If File.Extension.ToUpper = ".S19" Then
                                is32bit = False
                            ElseIf File.Extension.ToUpper = ".A90" Then
                                BL_only = True
                            ElseIf File.Extension.ToUpper = ".LA8" Then
                                redirect = True
                            End If
                        End If

                    End If

                    ' Apre il programma di aggiornamento PKX
                    If redirect Then
                        ' Exit Sub skips starting TimerApplication and Init_Porta, since the
                        ' window is closing.
                        Me.Visible = False
                        Me.Close()
                        Exit Sub
                    ElseIf BL_only Then
                        ' The helper is expected next to this executable; if Process.Start fails,
                        ' On Error Resume Next still reaches Me.Close.
                        Dim progpath As String = My.Application.Info.DirectoryPath & "\AVRprog.exe"
                        System.Diagnostics.Process.Start(progpath)
                        Me.Close()
                        Exit Sub
                    End If

                End With

            End If
        End With

        ' Parte il timer di controllo di stato
        TimerApplication.Start()

        ' Init COM
        Init_Porta()

    End Sub

#End Region

#Region "Firmware"

    ' Finestra per la selezione del firmware
    Private Sub File_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles PnlRev.Click, LblRev.Click, LblDescrRev.Click

        ' Chooses the dialog start folder: the current file's folder if it still exists, otherwise
        ' Documents. With no current file, the folder of the last saved file is used when it
        ' exists.
        If currentFile <> String.Empty Then
            Dim fileinfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(currentFile)
            Dim dirinfo As IO.DirectoryInfo = fileinfo.Directory

            ' Controlla se il percorso è valido
            If dirinfo.Exists Then
                OpenFile.InitialDirectory = dirinfo.FullName
            Else
                OpenFile.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If

            ' Controlla se il nome file è valido
            If fileinfo.Exists Then
                ' The file name is pre-filled only when the file is still there, so a moved file
                ' opens an empty name field.
                OpenFile.FileName = fileinfo.Name
            Else
                OpenFile.FileName = String.Empty
            End If

        Else
            OpenFile.FileName = String.Empty
            OpenFile.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            If My.Settings.LastFile <> String.Empty Then
                ' LastFile is the path stored by OpenFile_FileOk; only its folder is used here.
                Dim dirinfo As IO.DirectoryInfo = My.Computer.FileSystem.GetFileInfo(My.Settings.LastFile).Directory
                If dirinfo.Exists Then OpenFile.InitialDirectory = dirinfo.FullName
            End If
        End If


        ' The modal result is not read here; a confirmed choice is handled by OpenFile_FileOk,
        ' which the dialog raises only on OK.
        OpenFile.ShowDialog()
    End Sub

    ' Apre la finestra di dialogo per la scelta di un nuovo firmware
    Private Sub OpenFile_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles OpenFile.FileOk
        ' Re-derives is32bit from the new extension (only .S19 gives 16-bit addresses) and stores
        ' the path as LastFile for the next dialog.
        currentFile = OpenFile.FileName
        If currentFile = String.Empty Then
            LblRev.Text = strToLang("non disponibile...")
        Else
            Dim File As New IO.FileInfo(currentFile)
            LblRev.Text = File.Name
            If File.Extension.ToUpper = ".S19" Then
                is32bit = False
            Else
                is32bit = True
            End If
        End If

        ' Last File
        My.Settings.LastFile = currentFile

        ' Delay prima di visualizzare la modalita
        timeoutMessage = Now
    End Sub

#End Region

#Region "Timer"

    ''' <summary>
    ''' One tick takes one from timeoutComPort, and the timer stops itself at zero. Callers set the
    ''' interval, usually 100 ms. The handler runs on the UI thread, so it advances only while the
    ''' wait loops call Application.DoEvents.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If timeoutComPort > 0 Then
            timeoutComPort -= 1
        Else
            Timer1.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Same countdown for timeoutTryAgain. Programmazione sets a 1 ms interval and
    ''' Programmazione_715 a 10 ms one; Windows Forms timers cannot tick that fast, so the real
    ''' resend pause is longer than the tick count suggests.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If timeoutTryAgain > 0 Then
            timeoutTryAgain -= 1
        Else
            Timer2.Stop()
        End If
    End Sub

#End Region

#Region "Delegate"

    ''' <summary>
    ''' Returns True once some port answers detection, leaving SerialPort1 open on it with
    ''' programming set. It scans every port name (or only lockedPort) at 115200 baud, then repeats
    ''' once at 9600; on total failure it shows the error through EndComunication, which also closes
    ''' the port.
    ''' </summary>
    Private Function Connected() As Boolean
        Dim result As Boolean

        ' Configura la porta seriale
        Init_Porta()
        ' Set after Init_Porta, because Init_Porta clears it.
        programming = True

        ' Seleziona le porte seriali presenti sul computer
        Dim comports As Integer = My.Computer.Ports.SerialPortNames.Count

        ' Porte seriali presenti
        If comports > 0 Then

            ' Trova la porta USB
            Do
                LblNoSwitchOff.Text = strToLang("Attivare la funzione di Bootload sullo strumento...")
                LblStatus.Text = strToLang("Disconnesso...")
                For c = 0 To comports - 1

                    ' Chiude le comunicazioni
                    Try
                        ' Closing first allows PortName to be reassigned for the next candidate.
                        If SerialPort1.IsOpen Then SerialPort1.Close()
                    Catch
                    End Try

                    ' Se la porta è libera prova se è un usb
                    If lockedPort = String.Empty OrElse My.Computer.Ports.SerialPortNames(c) = lockedPort Then
                        Try
                            ' Init
                            SerialPort1.PortName = My.Computer.Ports.SerialPortNames(c)

                            ' Seriale
                            LblStatus.Text = SerialPort1.PortName & " " & strToLang("Rilevazione strumento in corso...")
                            ' A busy or failing port throws here and the empty Catch moves on to
                            ' the next name.
                            SerialPort1.Open()

                            ' Applica timeout
                            If Rilevamento(SerialPort1, Timer1) Then
                                ' Jumping to EndFunc skips the error path and keeps the port open
                                ' for the commands the caller sends next.
                                result = True : GoTo EndFunc
                            End If

                        Catch
                        End Try
                    End If
                Next

                ' Prova di nuovo contollando se il BL va a 9600 baud
                If SerialPort1.BaudRate = 9600 Then
                    Exit Do
                Else
                    ' Init_Porta restores 115200 baud and clears programming, so both are set
                    ' again after it.
                    Init_Porta()
                    SerialPort1.BaudRate = 9600
                    programming = True
                End If
            Loop

            ' Reached only after both passes fail.
            EndComunication(strToLang("Strumento non rilevato!"), True)
            result = False

            ' Porte seriali non presenti
        Else
            EndComunication(strToLang("Porte seriali assenti!"), True)
            result = False
        End If

        ' Exit
EndFunc:
        Return result
    End Function

    ''' <summary>
    ''' Returns True with SerialPort1 open and the controls locked, ready for the caller's command
    ''' chain. The clicked button is shown in white; any sender other than BtnProgram or BtnVerify
    ''' is treated as BtnProgramVerify. The 20 s hold keeps the idle tick away during the whole job.
    ''' </summary>
    Private Function StartComunication(ByVal button As Object) As Boolean
        timeoutMessage = Now.AddSeconds(20)
        Dim result As Boolean

        ' Avvia se presente un firmware
        If currentFile <> String.Empty Then

            ' Seleziona lo strumento
            If button Is BtnProgram Then
                BtnProgram.BackColor = Color.White
            ElseIf button Is BtnVerify Then
                BtnVerify.BackColor = Color.White
            Else
                BtnProgramVerify.BackColor = Color.White
            End If
            ' Locked until EndComunication re-enables them, so a second job cannot start while one
            ' runs.
            PnlRev.Enabled = False
            BtnVerify.Enabled = False
            BtnProgram.Enabled = False
            BtnProgramVerify.Enabled = False

            ' Setta la modalita
            If Connected() Then

                ' Visualizzazione Icona e percentuale
                LblPercent.Visible = True

                ' Informazioni sull'operazione da eseguire
                LblNoSwitchOff.Text = strToLang("Non spegnere o scollegare lo strumento...")
                ' LblPercent.Visible was set just above; BarValue fills its text as data is sent.
                result = True

            Else
                ' Connected has already called EndComunication, so the UI is restored and no
                ' further message is needed here.
                result = False
            End If

            ' Se non è selezionato alcun firmware
        Else
            ' With no file the controls were never locked, and EndComunication only sets the
            ' message and closes the port.
            EndComunication(strToLang("Nessun firmware selezionato!"), True)
            result = False
        End If

        ' Exit
        Return result
    End Function

    ''' <summary>
    ''' Common exit for every job. With inError the status reads "aborted" and the message goes to
    ''' the lower line; otherwise the message becomes the status and the lower line congratulates.
    ''' It stops Timer1, closes the port and clears programming, and the 20 s hold keeps the text on
    ''' screen.
    ''' </summary>
    Private Sub EndComunication(ByVal message As String, ByVal inError As Boolean)
        timeoutMessage = Now.AddSeconds(20)

        If inError Then
            LblStatus.Text = strToLang("Operazione interrotta...")
            LblNoSwitchOff.Text = message
        Else
            LblStatus.Text = message
            LblNoSwitchOff.Text = strToLang("Congratulazioni  ;-)")
            LblMemoryAddress.Text = String.Empty
        End If

        ' The dark grey matches the buttons' idle look, undoing the white set by StartComunication
        ' or Programmazione_SW22.
        BtnProgram.BackColor = Color.FromArgb(64, 64, 64)
        BtnVerify.BackColor = Color.FromArgb(64, 64, 64)
        BtnProgramVerify.BackColor = Color.FromArgb(64, 64, 64)
        PnlRev.Enabled = True
        BtnVerify.Enabled = True
        BtnProgram.Enabled = True
        BtnProgramVerify.Enabled = True
        Timer1.Stop()
        If SerialPort1.IsOpen Then SerialPort1.Close()
        programming = False
    End Sub

    ''' <summary>
    ''' Handles .HEX and .SW2 files through SW22Programmer, built with the file and locked port.
    ''' This method only polls its result, progress and programSize from the UI thread while showing
    ''' a countdown and the progress bar. Only BtnProgram is highlighted, since no verify step runs
    ''' on this path.
    ''' </summary>
    Private Sub Programmazione_SW22()
        timeoutMessage = Now.AddSeconds(20)

        ' Avvia se presente un firmware
        If currentFile <> String.Empty Then

            ' Avvia la programmazione
            BtnProgram.BackColor = Color.White
            PnlRev.Enabled = False
            BtnVerify.Enabled = False
            BtnProgram.Enabled = False
            BtnProgramVerify.Enabled = False

            ' Seleziona le porte seriali presenti sul computer
            Dim comports As Integer = My.Computer.Ports.SerialPortNames.Count

            ' Porte seriali presenti
            If comports > 0 Then

                ' Configura la porta seriale
                Init_Porta()
                ' Set after Init_Porta, which clears it; the wait loops below end as soon as it is
                ' cleared, for example by a confirmed close.
                programming = True

                ' Seriale
                LblStatus.Text = strToLang("Disconnesso...")
                LblNoSwitchOff.Text = strToLang("Attivare la funzione di Bootload sullo strumento...")

                ' The loops below only read sw22p.result and sw22p.progress and wait for them to
                ' move on while DoEvents keeps the form responsive.
                Dim sw22p As New SW22Programmer(currentFile, lockedPort)
                ' 200 ticks; the countdown text divides by 10, so at a 100 ms Timer1 interval this
                ' reads as 20 seconds.
                timeoutComPort = 200 : Timer1.Start()
                Dim tempo As Integer
                While programming And sw22p.result = SW22Programmer.Results.DeviceNotFound And timeoutComPort > 0
                    ' Assigning the Double to an Integer rounds to even: 195 / 10 = 19.5 shows 20,
                    ' while 185 / 10 = 18.5 shows 18.
                    tempo = timeoutComPort / 10
                    LblStatus.Text = strToLang("Ancora ") & tempo & strToLang(" secondi di tempo per attivare la funzione...")
                    Application.DoEvents()
                End While

                ' Cambio protocollo
                If sw22p.result >= SW22Programmer.Results.Programming Then
                    Dim progress As Integer = 0
                    ' Taken from the programmer so BarValue computes its percentage against the
                    ' size that is really being sent.
                    programSize = sw22p.programSize
                    LblPercent.Visible = True
                    LblStatus.Text = strToLang("Programmazione in corso...")
                    LblNoSwitchOff.Text = strToLang("Non spegnere o scollegare lo strumento...")
                    LblMemoryAddress.Text = "0.0 di " & Math.Round(programSize / 1024, 1).ToString("N1").Replace(",", ".") & " KB"
                    ' 50 ticks is an inactivity limit, not a total time. It is renewed whenever
                    ' progress advances below programSize, so a transfer that stalls for 50 ticks
                    ' leaves the loop with result still Programming and is reported as failed.
                    timeoutComPort = 50
                    While programming And sw22p.result < SW22Programmer.Results.Program_Complete And timeoutComPort > 0
                        If progress <> sw22p.progress Then
                            ' Progress
                            If programSize > sw22p.progress Then
                                timeoutComPort = 50 : progress = sw22p.progress
                            Else
                                progress = programSize
                            End If
                            BarValue(progress)
                            ' Sizes are shown in KB with one decimal and any comma replaced by a
                            ' dot, so 1536 bytes of 4096 read "1.5 di 4.0 KB".
                            LblMemoryAddress.Text = Math.Round(progress / 1024, 1).ToString("N1").Replace(",", ".") & " di " & Math.Round(programSize / 1024, 1).ToString("N1").Replace(",", ".") & " KB"
                        End If

                        Application.DoEvents()
                    End While

                End If

                ' Stato
                Select Case sw22p.result
                    Case SW22Programmer.Results.Not_Available
                        EndComunication("Firmware " & strToLang("non disponibile..."), True)
                    Case SW22Programmer.Results.Verifing_Error
                        EndComunication(strToLang("Verifica firmware fallita... "), True)
                    Case SW22Programmer.Results.Start_Error
                        EndComunication(strToLang("Impossibile avviare la procedura!"), True)
                    Case SW22Programmer.Results.DeviceNotFound : EndComunication(strToLang("Strumento non rilevato!"), True)
                    Case SW22Programmer.Results.Programming : EndComunication(strToLang("Programmazione fallita... "), True)
                    Case SW22Programmer.Results.Program_Complete : EndComunication(strToLang("Programmazione firmware completata..."), False)
                End Select

                ' programming is cleared once more after disposal so the idle tick can take over
                ' even when no listed result matched.
                sw22p.Dispose()
                programming = False

                ' Porte seriali non presenti
            Else
                EndComunication(strToLang("Porte seriali assenti!"), True)
            End If


            ' Se non è selezionato alcun firmware
        Else
            EndComunication(strToLang("Nessun firmware selezionato!"), True)
        End If
    End Sub

#End Region

#Region "Button"

    Private Sub BtnProgram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnProgram.Click
        ' .HEX and .SW2 files never reach the serial command chain below; the Verify buttons are
        ' hidden for them by the idle tick.
        If currentFile.ToUpper.EndsWith(".HEX") Or currentFile.ToUpper.EndsWith(".SW2") Then
            Programmazione_SW22()
            Exit Sub
        End If

        ' Order of the chain: detect, ERASE, pause, PROGR, send the file, pause, END. Each step
        ' reopens the port if it was closed, and every later failure still sends END before the
        ' error is shown.
        Try

            ' Avvia se presente un firmware
            If StartComunication(sender) Then

                ' Cancellazione firmware
                LblStatus.Text = strToLang("Azzeramento in corso...")
                If Not SerialPort1.IsOpen Then SerialPort1.Open()
                ' Captured once the port is open so the Catch below can close the stream even if
                ' SerialPort1 is in a bad state.
                portStream = SerialPort1.BaseStream
                If Cancellazione(SerialPort1, Timer1) Then

                    ' Cancella ogni traccia di comunicazione
                    timeoutComPort = 10 : Timer1.Start()
                    While timeoutComPort > 0 : Application.DoEvents() : End While : Timer1.Stop()

                    ' Init seriale per programmazione
                    LblStatus.Text = strToLang("Avvio programmazione...")
                    If Not SerialPort1.IsOpen Then SerialPort1.Open()
                    If Init_Programmazione(SerialPort1, Timer1) Then

                        ' Programmazione seriale
                        LblStatus.Text = strToLang("Programmazione in corso...")
                        If Not SerialPort1.IsOpen Then SerialPort1.Open()
                        If Programmazione(SerialPort1, Timer1, currentFile) Then

                            ' Verifica la fine programmazione
                            timeoutComPort = 55
                            Timer1.Start()
                            While timeoutComPort > 0 : Application.DoEvents() : End While : Timer1.Stop()

                            ' Fine Programmazione
                            If Fine_Programmazione(SerialPort1, Timer1) Then
                                EndComunication(strToLang("Programmazione firmware completata..."), False)
                            Else
                                ' A missing END acknowledgement is not treated as an error: the
                                ' job still ends on the success layout with a neutral message.
                                EndComunication(strToLang("Procedura conclusa..."), False)
                            End If
                        Else

                            ' Fine programmazione
                            Fine_Programmazione(SerialPort1, Timer1)
                            ' At this point LblStatus holds the "Err. NN" text written by
                            ' Programmazione, so the code is moved to the lower line while the
                            ' status reads "aborted".
                            EndComunication(LblStatus.Text, True)

                        End If

                        ' Programmazione non avviata
                    Else

                        ' Fine programmazione
                        Fine_Programmazione(SerialPort1, Timer1)
                        EndComunication(strToLang("Impossibile avviare la procedura!"), True)
                    End If

                    ' Errore di cancellazione
                Else
                    EndComunication(strToLang("Impossibile avviare la procedura!"), True)
                End If
            End If

        Catch ex As Exception
            MsgBox(strToLang("Programmazione fallita... ") & ex.Message)
            ' After an unexpected exception the form is closed. Any error while closing is
            ' ignored, and a form that stays open is reset.
            Try : portStream.Close() : Me.Close() : Catch : End Try
            If programming Then EndComunication(strToLang("Programmazione fallita... "), True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs VERIF and then sends the same file again. For text files the lines are identical to
    ''' programming and only the device's replies decide the result; for binary files verify
    ''' switches the packet prefixes to VER and VLB.
    ''' </summary>
    Private Sub BtnVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnVerify.Click
        Try

            ' Avvia se presente un firmware
            If StartComunication(sender) Then

                ' Riavvia il microcontrollore in verifica
                LblStatus.Text = strToLang("Avvio verifica...")
                If Not SerialPort1.IsOpen Then SerialPort1.Open()
                ' Stored so the Catch can close the stream before closing the form.
                portStream = SerialPort1.BaseStream
                If Init_Verify(SerialPort1, Timer1) Then

                    ' Cancella ogni traccia di comunicazione
                    timeoutComPort = 10 : Timer1.Start()
                    While timeoutComPort > 0 : Application.DoEvents() : End While : Timer1.Stop()

                    ' Programmazione seriale
                    LblStatus.Text = strToLang("Verifica in corso...")
                    If Not SerialPort1.IsOpen Then SerialPort1.Open()
                    If Programmazione(SerialPort1, Timer1, currentFile) Then

                        ' Verifica la fine programmazione
                        timeoutComPort = 55
                        Timer1.Start()
                        ' No Stop follows, because Timer1_Tick stops the timer itself when the
                        ' count reaches zero.
                        While timeoutComPort > 0 : Application.DoEvents() : End While

                        ' Fine Programmazione
                        If Fine_Programmazione(SerialPort1, Timer1) Then
                            EndComunication(strToLang("Verifica firmware completata..."), False)
                        Else
                            EndComunication(strToLang("Procedura conclusa..."), False)
                        End If
                    Else

                        ' Fine programmazione
                        Fine_Programmazione(SerialPort1, Timer1)
                        ' Reuses the "Err. NN" status written by Programmazione as the lower-line
                        ' message.
                        EndComunication(LblStatus.Text, True)

                    End If

                    ' Errore programmazione
                Else
                    EndComunication(strToLang("Impossibile avviare la verifica!"), True)
                End If
            End If

        Catch ex As Exception
            MsgBox(strToLang("Verifica firmware fallita... ") & ex.Message)
            ' After an unexpected exception the form closes; if it stays open and a job is still
            ' flagged, the UI is reset below.
            Try : portStream.Close() : Me.Close() : Catch : End Try
            If programming Then EndComunication(strToLang("Verifica firmware fallita... "), True)
        End Try
    End Sub

    ''' <summary>
    ''' Full sequence: detect, ERASE, PROGR, send, short pause, VERIF, send again, long pause, END.
    ''' Init_Verify sets verify between the two sends, so the second pass uses verification prefixes
    ''' and wording.
    ''' </summary>
    Private Sub BtnProgramVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnProgramVerify.Click
        Try

            ' Avvia se presente un firmware
            If StartComunication(sender) Then

                ' Cancellazione firmware
                LblStatus.Text = strToLang("Azzeramento in corso...")
                If Not SerialPort1.IsOpen Then SerialPort1.Open()
                portStream = SerialPort1.BaseStream
                If Cancellazione(SerialPort1, Timer1) Then

                    ' Cancella ogni traccia di comunicazione
                    timeoutComPort = 10 : Timer1.Start()
                    While timeoutComPort > 0 : Application.DoEvents() : End While : Timer1.Stop()

                    ' Init seriale per programmazione
                    LblStatus.Text = strToLang("Avvio programmazione...")
                    If Not SerialPort1.IsOpen Then SerialPort1.Open()
                    ' From here on each failure branch sends END before reporting, so the device
                    ' receives it whatever step failed.
                    If Init_Programmazione(SerialPort1, Timer1) Then

                        ' Programmazione seriale
                        LblStatus.Text = strToLang("Programmazione in corso...")
                        If Not SerialPort1.IsOpen Then SerialPort1.Open()
                        If Programmazione(SerialPort1, Timer1, currentFile) Then

                            ' Cancella ogni traccia di comunicazione
                            If Not SerialPort1.IsOpen Then SerialPort1.Open()
                            ' A 10-tick pause, about one second at 100 ms, between the end of
                            ' programming and VERIF.
                            timeoutComPort = 10 : Timer1.Start()
                            While timeoutComPort > 0 : Application.DoEvents() : End While

                            ' Riavvia il microcontrollore in verifica
                            LblStatus.Text = strToLang("Avvio verifica...")
                            If Init_Verify(SerialPort1, Timer1) Then

                                ' Programmazione seriale
                                LblStatus.Text = strToLang("Verifica in corso...")
                                If Not SerialPort1.IsOpen Then SerialPort1.Open()
                                If Programmazione(SerialPort1, Timer1, currentFile) Then

                                    ' Cancella ogni traccia di comunicazione
                                    If Not SerialPort1.IsOpen Then SerialPort1.Open()
                                    ' About 5.5 s before END, as in the program-only path.
                                    timeoutComPort = 55 : Timer1.Start()
                                    While timeoutComPort > 0 : Application.DoEvents() : End While : Timer1.Stop()

                                    ' Fine Programmazione
                                    If Fine_Programmazione(SerialPort1, Timer1) Then
                                        EndComunication(strToLang("Programmazione firmware completata..."), False)
                                    Else
                                        EndComunication(strToLang("Procedura conclusa..."), False)
                                    End If
                                Else

                                    ' Fine programmazione
                                    Fine_Programmazione(SerialPort1, Timer1)
                                    EndComunication(LblStatus.Text, True)
                                End If

                                ' Programmazione non avviata
                            Else

                                ' Fine programmazione
                                Fine_Programmazione(SerialPort1, Timer1)
                                ' Verification could not start, but programming already finished;
                                ' the message reports only the failed start.
                                EndComunication(strToLang("Impossibile avviare la verifica!"), True)

                            End If

                            ' Programmazione non avviata
                        Else

                            ' Fine programmazione
                            Fine_Programmazione(SerialPort1, Timer1)
                            ' LblStatus holds the "Err. NN" text left by the programming pass.
                            EndComunication(LblStatus.Text, True)

                        End If

                        ' Programmazione non avviata
                    Else

                        ' Fine programmazione
                        Fine_Programmazione(SerialPort1, Timer1)
                        EndComunication(strToLang("Impossibile avviare la procedura!"), True)

                    End If

                    ' Errore
                Else
                    EndComunication(strToLang("Impossibile avviare la procedura!"), True)
                End If
            End If

        Catch ex As Exception
            MsgBox(strToLang("Programmazione fallita... ") & ex.Message)
            Try : portStream.Close() : Me.Close() : Catch : End Try
            If programming Then EndComunication(strToLang("Programmazione fallita... "), True)
        End Try
    End Sub

#End Region

#Region "Delegate Load"

    ''' <summary>
    ''' Sends "R-NAK" and treats an ASCII NAK (21) reply within 3 ticks of 100 ms as a detected
    ''' bootloader. There are at most three sends while the port is open. Other reply bytes are
    ''' read but never decide the result.
    ''' </summary>
    Private Function Rilevamento(ByRef PortSerial As System.IO.Ports.SerialPort, ByRef Tempo As Timer) As Boolean
        Dim tentativi As Integer = 0
        Dim receive As Char
        Do

            ' Cancella port buffer
            If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

            ' Lettura seriale
            If PortSerial.IsOpen Then

                ' Scrittura comando
                Dim cmd = "R-NAK" & vbCrLf
                ' Every command in this file is five characters plus CR LF, for example "R-NAK",
                ' "ERASE", "PROGR", "VERIF" and "END  ".
                PortSerial.Write(cmd)

                ' Timer On
                Tempo.Stop() : timeoutComPort = 3 : Tempo.Interval = 100 : Tempo.Start()

                ' Timer
                Try

                    ' Attende prima del controllo dei dati
                    While PortSerial.BytesToRead = 0 And timeoutComPort > 0 : Application.DoEvents() : End While

                    ' Lettura
                    Do
                        ' receive keeps only the last byte read, and the loop ends as soon as that
                        ' byte is NAK or time runs out.
                        If PortSerial.BytesToRead Then receive = Chr(PortSerial.ReadByte())

                        ' Uscita per eccesso di tempo
                        Application.DoEvents()
                    Loop Until receive = Chr(21) Or timeoutComPort <= 0

                Catch ex As Exception
                    Return False
                End Try

                ' Uscita per riconoscimento
                If timeoutComPort > 0 And receive = Chr(21) Then
                    Return True
                End If

                ' Nessuna risposta
                If tentativi > 1 Then
                    Return False
                Else
                    tentativi += 1
                End If
            Else
                If tentativi > 2 Then
                    Return False
                Else
                    tentativi += 1
                    ' An exception from Open is not caught here; it propagates to the Catch in
                    ' Connected, which moves on to the next port.
                    If Not PortSerial.IsOpen Then PortSerial.Open()
                End If
            End If
        Loop

    End Function

    ''' <summary>
    ''' Sends ERASE and waits up to 70 ticks (about 7 s at 100 ms) for an ACK byte. With no answer
    ''' it sends again, three sends in all; an exception while waiting returns False at once.
    ''' </summary>
    Private Function Cancellazione(ByRef PortSerial As System.IO.Ports.SerialPort, ByRef Tempo As Timer) As Boolean
        Dim tentativi As Integer = 0
        Dim receive As Char
        Do

            ' Cancella port buffer
            If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

            ' Lettura seriale
            If PortSerial.IsOpen Then

                ' Scrittura comando
                Dim cmd = "ERASE" & vbCrLf
                PortSerial.Write(cmd)

                ' Timer On
                Tempo.Stop() : timeoutComPort = 70 : Tempo.Interval = 100 : Tempo.Start()

                ' Timer
                Try

                    ' Attende prima del controllo dei dati
                    While PortSerial.BytesToRead = 0 And timeoutComPort > 0 : Application.DoEvents() : End While

                    ' Lettura
                    Do
                        ' Only the most recent byte is compared, so any bytes before the ACK are
                        ' read and discarded.
                        If PortSerial.BytesToRead Then receive = Chr(PortSerial.ReadByte())

                        ' Uscita per eccesso di tempo
                        Application.DoEvents()
                    Loop Until receive = Chr(6) Or timeoutComPort <= 0

                Catch ex As Exception
                    Return False
                End Try

                ' Uscita per riconoscimento
                If timeoutComPort > 0 And receive = Chr(6) Then
                    Return True
                End If

                ' Nessuna risposta
                If tentativi > 1 Then
                    Return False
                Else
                    tentativi += 1
                End If
            Else
                ' The counter is shared with the no-reply case above; a closed port allows up to
                ' eleven reopen attempts.
                If tentativi > 10 Then
                    Return False
                Else
                    tentativi += 1
                    If Not PortSerial.IsOpen Then PortSerial.Open()
                End If
            End If
        Loop

    End Function

    ''' <summary>
    ''' Clears verify so the following transfer uses programming prefixes and wording. It sends
    ''' PROGR and waits up to 20 ticks; success is judged only by time left, since the read loop
    ''' ends early only on ACK or on an exception.
    ''' </summary>
    Private Function Init_Programmazione(ByRef PortSerial As System.IO.Ports.SerialPort, ByRef Tempo As Timer) As Boolean
        verify = False

        ' Lettura seriale
        Dim tentativi As Integer = 0
        Dim receive As Char
        Do

            ' Cancella port buffer
            If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

            ' Lettura seriale
            If PortSerial.IsOpen Then

                ' Scrittura comando
                Dim cmd = "PROGR" & vbCrLf
                PortSerial.Write(cmd)

                ' Timer
                timeoutComPort = 20 : Tempo.Interval = 100 : Tempo.Start()

                ' Timer
                Try

                    ' Attende prima del controllo dei dati
                    While PortSerial.BytesToRead = 0 And timeoutComPort > 0 : Application.DoEvents() : End While

                    ' Lettura
                    Do
                        If PortSerial.BytesToRead Then receive = Chr(PortSerial.ReadByte())

                        ' Uscita per eccesso di tempo
                        Application.DoEvents()
                    Loop Until receive = Chr(6) Or timeoutComPort <= 0

                Catch ex As Exception
                    ' An exception adds to the counter here and again in the no-reply branch
                    ' below, so it uses up two attempts.
                    tentativi += 1
                End Try

                ' Uscita per riconoscimento
                If timeoutComPort > 0 Then Return True

                ' Nessuna risposta
                If tentativi > 5 Then
                    Return False
                Else
                    tentativi += 1
                End If
            Else
                If tentativi > 5 Then
                    Return False
                Else
                    tentativi += 1
                    If Not PortSerial.IsOpen Then PortSerial.Open()
                End If
            End If
        Loop

    End Function

    ''' <summary>
    ''' Sends the firmware and returns True only if every record or page is acknowledged. Binary
    ''' formats go to Programmazione_715. Text files are sent line by line with CR LF, each line
    ''' waiting for a reply whose first character decides accept or retry. A failure writes "Err.
    ''' NN" into LblStatus before returning False.
    ''' </summary>
    Private Function Programmazione(ByRef PortSerial As System.IO.Ports.SerialPort, ByRef Tempo As Timer, ByVal File As String) As Boolean
        ' Istruzione 715
        If File.ToUpper.EndsWith(".LA715") Or
           File.ToUpper.EndsWith(".BIN") Or
           File.ToUpper.EndsWith(".LA7") Or File.ToUpper.EndsWith(".LA9") Or
           File.ToUpper.EndsWith(".KAL") Then

            ' These extensions are treated as raw binary images sent in pages, not as text
            ' records.
            Return Programmazione_715(PortSerial, Tempo, File)

        End If


        ' Istruzioni Standard e 32 bit High speed
        Dim replyTimeout As Byte
        ' At 9600 baud a 128-character line alone takes about 133 ms on the wire (10 bits per
        ' character), more than one 100 ms tick, so the reply limit grows from 2 to 5 ticks.
        If PortSerial.BaudRate = 9600 Then replyTimeout = 5 Else replyTimeout = 2

        ' Lunghezza file
        Dim content = My.Computer.FileSystem.ReadAllText(File)
        ' The character count includes line breaks, matching progress, which adds length + 2 per
        ' line; with CR LF files the bar ends at 100%, while with LF-only files progress outgrows
        ' programSize and BarValue leaves the bar unchanged.
        programSize = content.Length
        Dim progress As Integer = 0

        ' Lettura seriale
        Using parser As New FileIO.TextFieldParser(File)

            ' Legge il file seriale(sono righe a 126 + 2 caratteri "cr" + "lf")
            Do Until parser.EndOfData
' GoTo NextLine from inside the send loop lands here to read the next line without sending the
' current one.
NextLine:
                ' Variabili
                Dim str As String = Nothing
                Dim chars = parser.ReadLine.ToCharArray
                Dim cont As Integer = 0 : Dim c As Char
                ' A blank line holds no record: it is skipped before the loop below reads from it.
                If chars.Length = 0 Then Continue Do

                ' Ricostruisce la ROM
                If chars.Length < 126 Then
                    ' Copies characters up to LF or the end of the line; since ReadLine has
                    ' already removed line ends, this normally copies the whole line.
                    Do
                        c = chars(cont)
                        str += c
                        cont += 1
                    Loop Until c = vbLf Or cont >= chars.Length
                    If Not is32bit Then
                        Dim oldAdd As String = Mid(str, 5, 4)
                    Else
                        Dim oldAdd As String = Mid(str, 5, 8)
                    End If

                    ' Progress
                    progress += chars.Length + 2 ' "Cr" + "Lf"
                    BarValue(progress)
                    LblMemoryAddress.Text = Math.Round(progress / 1024, 1).ToString("N1").Replace(",", ".") & " di " & Math.Round(programSize / 1024, 1).ToString("N1").Replace(",", ".") & " KB"

                    ' Each line is sent with CR LF, which the device apparently uses to split
                    ' records.
                    str += vbCrLf

                    ' Lettura seriale
                    Dim tentativi As Integer = 0
                    ' Starting at zero lets the first send of each line go out without a pause.
                    timeoutTryAgain = 0
                    Do

                        ' Imposta il timer per il fallimento di scrittura (1ms)
                        Timer2.Interval = 1
                        Timer2.Start()

                        Try

                            ' Cancella port buffer
                            If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

                            ' Lettura seriale
                            Dim Str_ok As String = ""

                            ' Lunghezza pacchetti
                            If Mid(str, 2, 1) = "9" Then
                                timeoutComPort = 1
                                Tempo.Interval = 100 : Tempo.Start() : While timeoutComPort > 0 : Application.DoEvents() : End While
                            ElseIf Mid(str, 2, 1) = "0" Then
                                GoTo NextLine
                            End If

                            ' Attende riscrittura del pacchetto
                            While timeoutTryAgain > 0 : Application.DoEvents() : End While

                            ' Lettura seriale
                            If PortSerial.IsOpen Then

                                ' Programmazione seriale
                                PortSerial.Write(str)

                                ' Timer
                                timeoutComPort = replyTimeout : Tempo.Interval = 100 : Tempo.Start()

                                ' Attende i dati ed esce quando sono riempiti i buffer
                                While PortSerial.BytesToRead = 0 And timeoutComPort > 0 : Application.DoEvents() : End While

                                ' Timer
                                Dim receive As Char
                                Do
                                    ' Up to three reply characters are collected, but only the
                                    ' first is judged: '#' (35) and any other byte retry the line,
                                    ' ACK (6) moves on.
                                    If PortSerial.BytesToRead Then receive = Chr(PortSerial.ReadByte()) : Str_ok += receive

                                    ' Uscita per eccesso di tempo
                                    Application.DoEvents()
                                Loop Until Str_ok.Length >= 3 Or timeoutComPort <= 0

                                ' Cancella port buffer
                                If PortSerial.BytesToRead Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

                                ' Controllo
                                If timeoutComPort > 0 Then
                                    ' The error codes in this routine are 01 for a "#" reply, 02
                                    ' for any other reply, 03 for no reply in time, 04 for a
                                    ' closed port, 05 for an exception and 06 for a line too
                                    ' long to send. A line fails after eleven retries, which is
                                    ' twelve sends in all.
                                    If Asc(Mid(Str_ok, 1, 1)) = 35 Then                 ' Se l'ultimo pacchetto è errato
                                        If tentativi > 10 Then
                                            If Not verify Then
                                                LblStatus.Text = "Err. 01... " & strToLang("Programmazione fallita... ")
                                            Else
                                                LblStatus.Text = "Err. 01... " & strToLang("Verifica firmware fallita... ")
                                            End If
                                            Return False
                                        Else : timeoutTryAgain = 5 : tentativi += 1 : Continue Do
                                        End If
                                    ElseIf Asc(Mid(Str_ok, 1, 1)) = 6 Then              ' Se l'ultimo pacchetto è confermato
                                        ' Exit Do leaves the retry loop; the outer loop then reads
                                        ' the next line.
                                        Exit Do
                                    Else
                                        If tentativi > 10 Then
                                            If Not verify Then
                                                LblStatus.Text = "Err. 02... " & strToLang("Programmazione fallita... ")
                                            Else
                                                LblStatus.Text = "Err. 02... " & strToLang("Verifica firmware fallita... ")
                                            End If
                                            Return False
                                        Else : timeoutTryAgain = 5 : tentativi += 1 : Continue Do
                                        End If
                                    End If

                                Else
                                    If tentativi > 10 Then
                                        If Not verify Then
                                            LblStatus.Text = "Err. 03... " & strToLang("Programmazione fallita... ")
                                        Else
                                            LblStatus.Text = "Err. 03... " & strToLang("Verifica firmware fallita... ")
                                        End If
                                        Return False
                                    Else : timeoutTryAgain = 5 : tentativi += 1 : Continue Do
                                    End If
                                End If

                            Else
                                If tentativi > 10 Then
                                    If Not verify Then
                                        LblStatus.Text = "Err. 04... " & strToLang("Programmazione fallita... ")
                                    Else
                                        LblStatus.Text = "Err. 04... " & strToLang("Verifica firmware fallita... ")
                                    End If
                                    Return False
                                Else : timeoutTryAgain = 5 : tentativi += 1
                                    ' An exception from Open falls into the Catch below and ends
                                    ' the job as Err. 05.
                                    If Not PortSerial.IsOpen Then PortSerial.Open()
                                    Continue Do
                                End If
                            End If

                        Catch ex As Exception
                            ' Any exception ends the whole transfer at once, without using the
                            ' retry counter.
                            If Not verify Then
                                LblStatus.Text = "Err. 05... " & strToLang("Programmazione fallita... ")
                            Else
                                LblStatus.Text = "Err. 05... " & strToLang("Verifica firmware fallita... ")
                            End If
                            Return False
                        End Try
                    Loop
                Else
                    ' A line of 126 characters or more is not sent: the job fails rather than skip it.
                    If Not verify Then
                        LblStatus.Text = "Err. 06... " & strToLang("Programmazione fallita... ")
                    Else
                        LblStatus.Text = "Err. 06... " & strToLang("Verifica firmware fallita... ")
                    End If
                    Return False
                End If

            Loop

            ' Exit
            FileClose()
            ' Returning inside Using disposes the parser before the caller continues.
            Return True
        End Using

    End Function

    ''' <summary>
    ''' Sends a binary image in 1024-byte pages. Each packet is a three-letter prefix, the page
    ''' number as one character, ':', a 16-bit checksum high byte then low byte, '=', and the page
    ''' data. Each page waits for one reply byte: ACK moves to the next page, '#' or NAK or other
    ''' bytes retry.
    ''' </summary>
    Private Function Programmazione_715(ByRef PortSerial As System.IO.Ports.SerialPort, ByRef Tempo As Timer, ByVal File As String) As Boolean
        ' Lunghezza file
        Dim bytes() As Byte = My.Computer.FileSystem.ReadAllBytes(File)
        Dim progress As Integer = 0
        programSize = bytes.Length
        ' Page count and last-page size: 2500 bytes give 2500 \ 1024 + 1 = 3 pages with 452 bytes
        ' in the last; 2048 bytes give 2048 mod 1024 = 0, so pages drops to 2 and the last page is
        ' a full 1024.
        Dim pages As Integer = bytes.Length \ 1024 + 1
        Dim ultimapag As Integer = programSize Mod 1024
        If ultimapag = 0 Then pages -= 1 : ultimapag = 1024
        BarValue(progress)
        LblMemoryAddress.Text = "0.0 di " & Math.Round(programSize / 1024, 1).ToString("N1").Replace(",", ".") & " KB"

        ' Lunghezza seriale
        Dim pag As Byte = 0, pagsize As Integer = 1024, lastPage As Boolean
        ' A single-page image is sent as the last page from the start.
        If pages > 1 Then lastPage = False Else lastPage = True

        ' Prossimo pacchetto
NextPag:
        ' Each jump to NextPag rebuilds the packet for the page in pag; the Dim initialisers run
        ' again, so str, chars, sum and, further down, tentativi start fresh per page.
        Dim str As String = Nothing, chars As String = Nothing, sum As Integer = 0
        Dim size As Integer
        If Not lastPage Then
            size = pagsize
        Else
            size = ultimapag
        End If
        ' Progress counts the page before it is sent, so the bar shows a page as done while it is
        ' still in flight.
        progress += size
        BarValue(progress)
        LblMemoryAddress.Text = Math.Round(progress / 1024, 1).ToString("N1").Replace(",", ".") & " di " & Math.Round(programSize / 1024, 1).ToString("N1").Replace(",", ".") & " KB"

        ' Codice
        Try
            ' Byte range of the page: for page 2 of a 2500-byte image this runs from 2048 to 2499.
            ' An index outside the array ends the job with the "unable to start" message.
            For c = pag * pagsize To size + pag * pagsize - 1
                chars += Chr(bytes(c))
                sum += bytes(c)
            Next
        Catch ex As Exception
            LblStatus.Text = strToLang("Impossibile avviare la procedura!")
            Return False
        End Try

        ' Checksum
        Dim low As Byte = sum And 255
        ' Checksum is the byte sum kept to 16 bits: a page summing to 130000 keeps 64464, sent as
        ' high 251 and low 208.
        Dim high As Byte = (sum And 65280) / 256

        ' Checksum e conversione
        If Not verify Then
            If Not lastPage Then
                ' PRG and VER mark ordinary pages, PLB and VLB the last one; verify, set by
                ' Init_Programmazione or Init_Verify, picks the pair.
                str = "PRG" & Chr(pag) & ":" & Chr(high) & Chr(low) & "=" & chars
            Else
                str = "PLB" & Chr(pag) & ":" & Chr(high) & Chr(low) & "=" & chars
            End If
        Else
            If Not lastPage Then
                str = "VER" & Chr(pag) & ":" & Chr(high) & Chr(low) & "=" & chars
            Else
                str = "VLB" & Chr(pag) & ":" & Chr(high) & Chr(low) & "=" & chars
            End If
        End If

        ' Lettura seriale
        Dim tentativi As Byte = 0
        ' Zero so the first send of each page goes out without a pause.
        timeoutTryAgain = 0
        Do

            ' Imposta il timer per il fallimento di scrittura (10ms)
            Timer2.Interval = 10
            Timer2.Start()

            Try

                ' Cancella port buffer
                If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

                ' Lettura seriale
                Dim Str_ok As String = ""

                ' Attende prima di riscrivere il pacchetto
                While timeoutTryAgain > 0 : Application.DoEvents() : End While

                ' Lettura seriale
                If PortSerial.IsOpen Then

                    ' Programmazione seriale
                    PortSerial.Write(str)

                    ' Timer
                    timeoutComPort = 5
                    Tempo.Interval = 100 : Tempo.Start()

                    Dim receive As Char
                    Do
                        If PortSerial.BytesToRead Then receive = Chr(PortSerial.ReadByte()) : Str_ok += receive

                        ' Uscita per eccesso di tempo
                        Application.DoEvents()
                    Loop Until Str_ok.Length > 0 Or timeoutComPort <= 0

                    ' Cancella port buffer
                    If PortSerial.BytesToRead Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

                    ' Controllo
                    If timeoutComPort > 0 Then
                        ' Retry limits depend on the reply: '#' allows six retries with a 5-tick
                        ' pause, NAK (21) allows 21 retries with a 10-tick pause, other bytes and
                        ' timeouts allow six.
                        If Asc(Mid(Str_ok, 1, 1)) = 35 Then

                            ' Il programma principale ha trovato una checksum errata
                            If tentativi > 5 Then
                                If Not verify Then
                                    LblStatus.Text = "Err. 01... " & strToLang("Programmazione fallita... ")
                                Else
                                    LblStatus.Text = "Err. 01... " & strToLang("Verifica firmware fallita... ")
                                End If
                                Return False
                            Else : timeoutTryAgain = 5 : tentativi += 1 : Continue Do
                            End If

                        ElseIf Asc(Mid(Str_ok, 1, 1)) = 21 Then

                            ' Errore di comunicazione
                            If tentativi > 20 Then
                                If Not verify Then
                                    LblStatus.Text = "Err. 02... " & strToLang("Programmazione fallita... ")
                                Else
                                    LblStatus.Text = "Err. 02... " & strToLang("Verifica firmware fallita... ")
                                End If
                                Return False
                            Else : timeoutTryAgain = 10 : tentativi += 1 : Continue Do
                            End If

                        ElseIf Asc(Mid(Str_ok, 1, 1)) = 6 Then

                            ' OK,1 byte è arrivato correttamente,passo alla prossima pagina
                            pag += 1 : If pag < pages - 1 Then GoTo NextPag
                            If lastPage Then GoTo EndTx
                            lastPage = True
                            GoTo NextPag

                        Else

                            ' Errore generico
                            If tentativi > 5 Then
                                If Not verify Then
                                    LblStatus.Text = "Err. 03... " & strToLang("Programmazione fallita... ")
                                Else
                                    LblStatus.Text = "Err. 03... " & strToLang("Verifica firmware fallita... ")
                                End If
                                Return False
                            Else : timeoutTryAgain = 5 : tentativi += 1 : Continue Do
                            End If
                        End If

                    Else

                        ' Errore di timeout
                        If tentativi > 5 Then
                            If Not verify Then
                                LblStatus.Text = "Err. 04... " & strToLang("Programmazione fallita... ")
                            Else
                                LblStatus.Text = "Err. 04... " & strToLang("Verifica firmware fallita... ")
                            End If
                            Return False
                        Else : timeoutTryAgain = 5 : tentativi += 1 : Continue Do
                        End If
                    End If

                Else
                    If tentativi > 10 Then
                        If Not verify Then
                            LblStatus.Text = "Err. 05... " & strToLang("Programmazione fallita... ")
                        Else
                            LblStatus.Text = "Err. 05... " & strToLang("Verifica firmware fallita... ")
                        End If
                        Return False
                    Else : timeoutTryAgain = 5 : tentativi += 1
                        ' An exception from Open falls into the Catch and ends the job as Err. 06.
                        If Not PortSerial.IsOpen Then PortSerial.Open()
                        Continue Do
                    End If
                End If

' Reached only after the last page is acknowledged; falling through leads to Exit Do and Return
' True.
EndTx:
            Catch ex As Exception
                If Not verify Then
                    LblStatus.Text = "Err. 06... " & strToLang("Programmazione fallita... ")
                Else
                    LblStatus.Text = "Err. 06... " & strToLang("Verifica firmware fallita... ")
                End If
                Return False
            End Try
            Exit Do
        Loop

        Return True

    End Function

    ''' <summary>
    ''' Sends END, waits up to 3 ticks and treats any time left as acknowledgement, with up to seven
    ''' sends. Callers use the result only to choose between the "completed" and "procedure
    ''' completed" messages, and also call it after failures so the device gets END either way.
    ''' </summary>
    Private Function Fine_Programmazione(ByRef PortSerial As System.IO.Ports.SerialPort, ByRef Tempo As Timer) As Boolean

        ' Lettura seriale
        Dim tentativi As Integer = 0
        Dim receive As Char
        Do

            Try
                ' Cancella port buffer
                If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

                ' Lettura seriale
                If PortSerial.IsOpen Then

                    ' Scrittura comando
                    Dim cmd = "END  " & vbCrLf
                    PortSerial.Write(cmd)

                    ' Timer
                    timeoutComPort = 3 : Tempo.Interval = 100 : Tempo.Start()

                    ' Timer
                    Try

                        ' Attende prima del controllo dei dati
                        While PortSerial.BytesToRead = 0 And timeoutComPort > 0 : Application.DoEvents() : End While

                        ' Lettura
                        Do
                            If PortSerial.BytesToRead Then receive = Chr(PortSerial.ReadByte())

                            ' Uscita per eccesso di tempo
                            Application.DoEvents()
                        Loop Until receive = Chr(6) Or timeoutComPort <= 0

                        ' Cancella port buffer
                        If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Loop While PortSerial.BytesToRead And timeoutComPort > 0

                    Catch ex As Exception
                    End Try

                    ' Uscita per riconoscimento
                    If timeoutComPort > 0 Then
                        Return True
                    End If

                    ' Nessuna risposta
                    If tentativi > 5 Then : Return False
                    Else : tentativi += 1
                    End If
                Else
                    If tentativi > 5 Then : Return False
                    Else : tentativi += 1
                        If Not PortSerial.IsOpen Then PortSerial.Open()
                    End If
                End If
            Catch ex As Exception
                ' Any exception outside the inner Try, such as a failed reopen, returns False
                ' without further attempts.
                Return False
            End Try
        Loop

    End Function

    ''' <summary>
    ''' Sets verify so the following Programmazione call uses verification prefixes and wording,
    ''' then sends VERIF with the same three-tick, seven-send pattern as Fine_Programmazione.
    ''' </summary>
    Private Function Init_Verify(ByRef PortSerial As System.IO.Ports.SerialPort, ByRef Tempo As Timer) As Boolean
        verify = True

        ' Lettura seriale
        Dim tentativi As Integer = 0
        Dim receive As Char
        Do

            ' Cancella port buffer
            If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead

            ' Lettura seriale
            If PortSerial.IsOpen Then

                ' Scrittura comando
                Dim cmd = "VERIF" & vbCrLf
                PortSerial.Write(cmd)

                ' Timer
                timeoutComPort = 3 : Tempo.Interval = 100 : Tempo.Start()

                ' Timer
                Try

                    ' Attende prima del controllo dei dati
                    While PortSerial.BytesToRead = 0 And timeoutComPort > 0 : Application.DoEvents() : End While

                    ' Lettura
                    Do
                        If PortSerial.BytesToRead Then receive = Chr(PortSerial.ReadByte())

                        ' Uscita per eccesso di tempo
                        Application.DoEvents()
                    Loop Until receive = Chr(6) Or timeoutComPort <= 0

                    ' Cancella port buffer
                    If PortSerial.BytesToRead > 0 Then Do : PortSerial.ReadByte() : Application.DoEvents() : Loop While PortSerial.BytesToRead And timeoutComPort > 0

                Catch ex As Exception
                End Try

                ' Uscita per riconoscimento
                If timeoutComPort > 0 Then
                    ' Time left is taken as acknowledgement, since the read loop ends early only
                    ' on ACK or an exception.
                    Return True
                End If

                ' Nessuna risposta
                If tentativi > 5 Then
                    Return False
                Else
                    tentativi += 1
                End If
            Else
                If tentativi > 5 Then
                    Return False
                Else
                    tentativi += 1
                    If Not PortSerial.IsOpen Then PortSerial.Open()
                End If
            End If
        Loop

    End Function

#End Region

#Region "Form"

    ' Move
    Private Sub Form_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PnlIcon.MouseLeave, PnlMain.MouseLeave, LblTitle.MouseLeave, GrbMain.MouseLeave, LblNoSwitchOff.MouseLeave, TlpBar.MouseLeave, PnlBarEmpty.MouseLeave, PnlBarFull.MouseLeave, LblPercent.MouseLeave, LblPercentCopy.MouseLeave, LblStatus.MouseLeave
        ' Leaving a control ends any drag, so a press that began elsewhere cannot move the window.
        diffPos = Point.Empty
    End Sub

    Private Sub Form_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PnlIcon.MouseDown, PnlMain.MouseDown, LblTitle.MouseDown, GrbMain.MouseDown, LblNoSwitchOff.MouseDown, TlpBar.MouseDown, PnlBarEmpty.MouseDown, PnlBarFull.MouseDown, LblPercent.MouseDown, LblPercentCopy.MouseDown, LblStatus.MouseDown
        Dim c As Control = CType(sender, Control)
        ' Stores the negated click position relative to the form's client origin: a control at
        ' (20, 30) clicked at (5, 4) gives (-25, -34), and moving sets Location to the cursor plus
        ' this offset.
        diffPos = New Point(-e.X - (c.PointToScreen(Point.Empty).X - Me.PointToScreen(Point.Empty).X), _
                            -e.Y - (c.PointToScreen(Point.Empty).Y - Me.PointToScreen(Point.Empty).Y))

    End Sub

    Private Sub Form_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PnlIcon.MouseMove, PnlMain.MouseMove, LblTitle.MouseMove, GrbMain.MouseMove, LblNoSwitchOff.MouseMove, TlpBar.MouseMove, PnlBarEmpty.MouseMove, PnlBarFull.MouseMove, LblPercent.MouseMove, LblPercentCopy.MouseMove, LblStatus.MouseMove
        ' Dragging needs the left button and an offset recorded by MouseDown; a plain move with
        ' the button up does nothing.
        If e.Button = Windows.Forms.MouseButtons.Left And diffPos <> Point.Empty Then
            Dim newLocation As Point = Control.MousePosition
            newLocation.Offset(diffPos.X, diffPos.Y)
            Me.Location = newLocation
        End If
    End Sub

    ' Form status
    Private Sub LblPercent_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblPercent.VisibleChanged, LblPercent.TextChanged
        ' The copy label always shows the same text and visibility as LblPercent.
        LblPercentCopy.Text = LblPercent.Text
        LblPercentCopy.Visible = LblPercent.Visible
    End Sub

    Private Sub LblStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblStatus.TextChanged
        ' Matches the failure strings in both languages, including the "Err. NN" messages, which
        ' all contain one of these words.
        If LblStatus.Text.Contains("fallita") Or LblStatus.Text.Contains("failed") Then
            LblStatus.ForeColor = Color.Yellow
        Else : LblStatus.ForeColor = Color.White
        End If
    End Sub

    ' Chiude la finestra FormMain
    Private Sub FormMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The confirmation is asked only for a user-initiated close while a job is flagged as
        ' running.
        If e.CloseReason = CloseReason.UserClosing Then

            ' Si sta cercando di chiudere l'applicazione...
            If programming Then

                ' ...e si sta programmando
                If MsgBox(strToLang("Chiudere l'applicazione durante la procedura di aggiornamento potrebbe compromettere il corretto funzionamento dello strumento." & vbNewLine & "Chiudere comunque l'applicazione?"), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                    ' Cancel keeps the window; answering Yes clears programming, which also ends
                    ' the SW22 wait loops.
                    e.Cancel = True
                Else : programming = False
                End If
            End If
        End If
    End Sub

    ' Pulsante chiudi
    Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    ' Reset stato del programmatore
    Private Sub TimerApplication_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerApplication.Tick
        ' Condizione di reset
        If Not programming AndAlso timeoutMessage < Now Then

            ' Connessione o dispositivo non rilevati
            LblStatus.Text = strToLang("Disconnesso...")

            ' Se un firmware è stato selezionato
            If currentFile <> String.Empty Then

                ' Imposta il tipo di programmatore 
                If currentFile.ToUpper.EndsWith(".HEX") Or currentFile.ToUpper.EndsWith(".SW2") Then
                    ' Verify buttons are hidden because BtnProgram_Click is the only handler that
                    ' sends these files to Programmazione_SW22; the other buttons would run the
                    ' text protocol on them.
                    LblNoSwitchOff.Text = strToLang("Assicurarsi che lo strumento sia spento...")
                    BtnProgramVerify.Visible = False
                    BtnVerify.Visible = False
                Else
                    LblNoSwitchOff.Text = strToLang("Attivare la funzione di Bootload sullo strumento...")
                    BtnProgramVerify.Visible = True
                    BtnVerify.Visible = True
                End If

            Else
                ' Nessun firmware selezionato
                LblNoSwitchOff.Text = strToLang("Selezionare un firmware Ixdezo...")
                BtnProgramVerify.Visible = True
                BtnVerify.Visible = True
            End If

            ' Resetta le barre di progresso
            programSize = 100
            BarValue(0)
            LblPercent.Text = 0 & strToLang("% Completato")
            LblPercent.Visible = False
            LblMemoryAddress.Text = String.Empty
        End If
    End Sub

#End Region

#Region "Barra di progresso"

    ' Setta il progresso attuale di programmazione
    Private Sub BarValue(ByVal value As Double)
        ' val is the share of programSize in percent with 2 decimals. For example, 512 of 2048
        ' gives 25, so the columns are 25/75. Values outside 0 to 100 leave the bar unchanged.
        ' An empty file (programSize 0) gives NaN or infinity, which also leave it unchanged.
        Dim val As Single = Math.Round(value * 100 / programSize, 2)
        TlpBar.ColumnStyles(0).SizeType = SizeType.Percent
        TlpBar.ColumnStyles(1).SizeType = SizeType.Percent
        If val >= 0 And val <= 100 Then
            ' The label shows a whole percentage, while the column widths keep the two decimals.
            Dim round As Integer = Math.Round(val)
            LblPercent.Text = round & strToLang("% Completato")
            ' The two columns always add up to 100, so the filled and empty panels split the bar's
            ' width.
            TlpBar.ColumnStyles(1).Width = 100 - val
            TlpBar.ColumnStyles(0).Width = val
        End If
    End Sub

#End Region

#Region "Microcontrollore seriale"

#Region "Buttons"

    Private Sub BtnSerialPort_Click(sender As Object, e As EventArgs) Handles BtnSerialPort.Click
        ' The list opens only when no job runs and at least one port exists; otherwise the press
        ' just beeps.
        If Not programming AndAlso My.Computer.Ports.SerialPortNames.Count > 0 Then
            CmbSerialPort.Items.Clear()
            CmbSerialPort.Items.Add("AUTO")

            ' Lista porte disponibili
            For i As Integer = 1 To 99
                If My.Computer.Ports.SerialPortNames.Contains("COM" & i) Then
                    CmbSerialPort.Items.Add("COM" & i)
                End If
            Next

            ' Scrittura porta bloccata
            If lockedPort <> String.Empty AndAlso CmbSerialPort.Items.Contains(lockedPort) Then
                ' The locked port is preselected if it is still present; otherwise the list falls
                ' back to AUTO.
                CmbSerialPort.SelectedIndex = CmbSerialPort.Items.IndexOf(lockedPort)
            Else
                CmbSerialPort.SelectedIndex = 0
            End If

            ' Visualizza lista
            PnlSerialPort.Visible = True
            CmbSerialPort.Select()
            CmbSerialPort.DroppedDown = True
        Else
            Beep()
        End If
    End Sub

    Private Sub CmbSerialPort_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbSerialPort.DropDownClosed
        ' Index 0 is AUTO and clears the lock; closing the list without a change still applies the
        ' current selection.
        If CmbSerialPort.SelectedIndex > 0 Then
            lockedPort = CmbSerialPort.SelectedItem.ToString
            BtnSerialPort.Text = lockedPort
        Else
            lockedPort = String.Empty
            BtnSerialPort.Text = "AUTO"
        End If
        PnlSerialPort.Visible = False
    End Sub

#End Region

#End Region

End Class
