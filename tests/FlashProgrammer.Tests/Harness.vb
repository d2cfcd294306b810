Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts FormMain as the program does and drives it as its user would. The tests share the
''' instrument stand-in that stubs/with-instrument puts on /dev/ttyUSB0, so they run one at a time.
''' </summary>
Module Harness

    ''' <summary>
    ''' Shows a new FormMain with the given command line, as My.Application hands it on.
    ''' </summary>
    Function Start(ByVal ParamArray args As String()) As FormMain
        GetType(ApplicationServices.ConsoleApplicationBase) _
            .GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .SetValue(Flash_Programmer.My.Application, Array.AsReadOnly(args))
        Dim form As New FormMain
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Sub Pump(ByVal seconds As Double)
        Dim until = Now.AddSeconds(seconds)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Chooses the file as the firmware dialog does when its user picks one.
    ''' </summary>
    Sub Choose(ByVal form As FormMain, ByVal file As String)
        form.OpenFile.FileName = file
        GetType(FileDialog).GetMethod("OnFileOk", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(form.OpenFile, {New ComponentModel.CancelEventArgs})
    End Sub

    Sub Click(ByVal control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Picks the port in the serial port menu and closes it.
    ''' </summary>
    Sub LockPort(ByVal form As FormMain, ByVal port As String)
        form.CmbSerialPort.Items.Add(port)
        form.CmbSerialPort.SelectedItem = port
        form.CmbSerialPort.DroppedDown = True
        form.CmbSerialPort.DroppedDown = False
    End Sub

    ''' <summary>
    ''' Runs the action on the message loop once a window of that type is open, such as a dialog
    ''' that the form shows modally.
    ''' </summary>
    Sub WhenShown(ByVal typeName As String, ByVal action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim window = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = typeName)
                If window IsNot Nothing Then
                    timer.Stop()
                    action(window)
                End If
            End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' The texts that the label shows from now on.
    ''' </summary>
    Function Record(ByVal label As Label) As List(Of String)
        Dim texts As New List(Of String)
        AddHandler label.TextChanged, Sub() texts.Add(label.Text)
        Return texts
    End Function

    Function Image() As Byte()
        Return IO.File.ReadAllBytes(Environment.GetEnvironmentVariable("INSTRUMENT_IMAGE"))
    End Function

End Module
