''' <summary>
''' Programs a .HEX or .SW2 firmware line by line on its own thread, while FormMain polls result,
''' progress and programSize. It waits for the instrument's bootloader on every serial port, or
''' only on the given one, until it answers or Dispose is called.
''' </summary>
Public Class SW22Programmer
    Implements IDisposable

    ''' <summary>
    ''' FormMain relies on this order: DeviceNotFound while the search goes on, Programming and
    ''' later values once the instrument answered, Program_Complete and later values at the end.
    ''' </summary>
    Public Enum Results
        Not_Available
        Start_Error
        DeviceNotFound
        Programming
        Program_Complete
        Verifing_Error
    End Enum

    Public result As Results = Results.DeviceNotFound
    ''' <summary>
    ''' The characters sent so far, each line counted with its CR LF.
    ''' </summary>
    Public progress As Integer
    ''' <summary>
    ''' The length of the file in characters.
    ''' </summary>
    Public programSize As Integer

    Private ReadOnly file As String
    ''' <summary>
    ''' An empty value means every port, as FormMain's lockedPort.
    ''' </summary>
    Private ReadOnly lockedPort As String
    Private ReadOnly serialPort As New System.IO.Ports.SerialPort
    Private ReadOnly worker As Threading.Thread
    Private stopping As Boolean

    Public Sub New(ByVal file As String, ByVal port As String)
        Me.file = file
        lockedPort = port
        worker = New Threading.Thread(AddressOf Work) With {.IsBackground = True}
        worker.Start()
    End Sub

    Private Sub Work()
        Dim lines As String()
        Try
            Dim content = My.Computer.FileSystem.ReadAllText(file)
            programSize = content.Length
            lines = content.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Catch ex As Exception
            lines = New String() {}
        End Try
        If lines.Length = 0 Then result = Results.Not_Available : Exit Sub

        ' Same port settings as FormMain's Init_Porta
        serialPort.BaudRate = 115200
        serialPort.DataBits = 8
        serialPort.Parity = System.IO.Ports.Parity.None
        serialPort.StopBits = System.IO.Ports.StopBits.One
        serialPort.Handshake = System.IO.Ports.Handshake.None
        serialPort.Encoding = System.Text.Encoding.GetEncoding(1252)
        serialPort.ReadTimeout = 300

        Try
            ' The user turns the instrument on in bootload mode while this goes on
            Do Until Detected()
                If stopping Then Exit Sub
                Threading.Thread.Sleep(100)
            Loop

            If Send("PROGR")(0) <> Chr(6) Then result = Results.Start_Error : Exit Sub
            result = Results.Programming

            For Each line In lines
                Dim tentativi As Integer = 0
                Do
                    If stopping Then Exit Sub
                    Dim reply = Send(line, 3)
                    If reply(0) = Chr(6) Then Exit Do
                    ' A line refused with "#" is sent again a few times; no reply leaves the result
                    ' at Programming, which the form reports as failed
                    If reply(0) <> "#" Then Exit Sub
                    tentativi += 1
                    If tentativi > 3 Then result = Results.Verifing_Error : Exit Sub
                Loop
                progress += line.Length + 2 ' "Cr" + "Lf"
            Next

            If Send("END  ")(0) = Chr(6) Then result = Results.Program_Complete
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends "R-NAK" on each port in turn and leaves open the one answered with NAK (21).
    ''' </summary>
    Private Function Detected() As Boolean
        For Each name In My.Computer.Ports.SerialPortNames
            If stopping Then Return False
            If lockedPort = String.Empty OrElse name = lockedPort Then
                Try
                    serialPort.PortName = name
                    serialPort.Open()
                    If Send("R-NAK")(0) = Chr(21) Then Return True
                Catch ex As Exception
                End Try
                If serialPort.IsOpen Then serialPort.Close()
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes the line with CR LF and returns the first count bytes of the reply, or a single
    ''' NUL when nothing came back in time.
    ''' </summary>
    Private Function Send(ByVal line As String, Optional ByVal count As Integer = 1) As String
        serialPort.DiscardInBuffer()
        serialPort.Write(line & vbCrLf)
        Dim reply As String = ""
        Try
            While reply.Length < count
                reply += Chr(serialPort.ReadByte())
            End While
        Catch ex As TimeoutException
        End Try
        Return If(reply = "", Chr(0), reply)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        stopping = True
        worker.Join()
        If serialPort.IsOpen Then serialPort.Close()
        serialPort.Dispose()
    End Sub

End Class
