' Stand-in for the instrument's serial bootloader, for runs and tests on machines without one.
' It reads the port's bytes on its standard input and answers on its standard output, as
' FormMain and SW22Programmer expect. Its flash is a map from address to byte; "END  " saves the
' bytes programmed since the last "PROGR", in address order, to the file named by the first
' argument.
Module Bootloader

    Const ACK As Byte = 6, NAK As Byte = 21
    ''' <summary>
    ''' The last page (PLB, VLB) carries no length: it ends when the line stays quiet this long.
    ''' </summary>
    Const QuietMs As Integer = 100

    ReadOnly received As New Concurrent.BlockingCollection(Of Integer)
    ReadOnly flash As New Dictionary(Of Long, Byte)
    ReadOnly programmed As New SortedSet(Of Long)
    ReadOnly output As IO.Stream = Console.OpenStandardOutput()
    Dim verifying As Boolean
    ''' <summary>
    ''' The upper address bits set by Intel HEX record types 02 and 04.
    ''' </summary>
    Dim upperAddress As Long

    Sub Main(ByVal args As String())
        Dim input = Console.OpenStandardInput()
        Dim reader As New Threading.Thread(
            Sub()
                Dim b As Integer
                Do
                    b = input.ReadByte()
                    received.Add(b)
                Loop Until b < 0
            End Sub) With {.IsBackground = True}
        reader.Start()

        Dim frame As New List(Of Byte)
        Dim value As Integer
        Do While received.TryTake(value, Threading.Timeout.Infinite) AndAlso value >= 0
            frame.Add(CByte(value))
            ' A page starts with its command, its number (any byte) and ":"; VERIF starts as VER
            Dim head = Text(frame.Take(3))
            Dim paged = {"PRG", "VER", "PLB", "VLB"}.Contains(head)
            If paged AndAlso frame.Count < 5 Then Continue Do
            paged = paged AndAlso frame(4) = AscW(":")
            If paged AndAlso (head = "PRG" OrElse head = "VER") Then
                If frame.Count = 8 + 1024 Then Page(frame) : frame.Clear()
            ElseIf paged Then
                While received.TryTake(value, QuietMs) AndAlso value >= 0
                    frame.Add(CByte(value))
                End While
                Page(frame) : frame.Clear()
            ElseIf value = 10 Then
                Command(Text(frame).TrimEnd(ChrW(13), ChrW(10)), args(0))
                frame.Clear()
            End If
        Loop
    End Sub

    Private Function Text(ByVal bytes As IEnumerable(Of Byte)) As String
        Return String.Concat(bytes.Select(Function(b) ChrW(b)))
    End Function

    Private Sub Reply(ByVal ParamArray bytes As Byte())
        output.Write(bytes, 0, bytes.Length)
        output.Flush()
    End Sub

    Private Sub Command(ByVal line As String, ByVal imageFile As String)
        Select Case line
            Case "ERASE"
                flash.Clear()
                Reply(ACK)
            Case "PROGR", "VERIF"
                verifying = (line = "VERIF")
                If Not verifying Then programmed.Clear()
                upperAddress = 0
                Reply(ACK)
            Case "END  "
                IO.File.WriteAllBytes(imageFile, programmed.Select(Function(address) flash(address)).ToArray())
                Reply(ACK)
            Case Else
                If line.StartsWith("S") OrElse line.StartsWith(":") Then
                    ' A line takes about 87 microseconds a character to arrive at 115200 baud, which the
                    ' pseudo-terminal doesn't take: the reply waits as long, as on a real port.
                    Threading.Thread.Sleep(line.Length \ 11)
                    ' A text line is answered with three bytes: ACK CR LF, or "#" CR LF
                    Reply(If(TextLine(line), ACK, AscW("#")), 13, 10)
                Else
                    ' "R-NAK", and any command it doesn't know
                    Reply(NAK)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Checks an S-record or an Intel HEX line by its checksum, then writes its data or compares
    ''' it with the flash.
    ''' </summary>
    Private Function TextLine(ByVal line As String) As Boolean
        Dim bytes As New List(Of Byte)
        Try
            For i = If(line(0) = ":", 1, 2) To line.Length - 2 Step 2
                bytes.Add(Convert.ToByte(line.Substring(i, 2), 16))
            Next
        Catch ex As FormatException
            Return False
        End Try
        If bytes.Count < 4 Then Return False

        If line(0) = "S" Then
            ' S<type> count address data checksum: the count covers address, data and checksum,
            ' and the checksum is the ones' complement of the byte sum
            If bytes(0) <> bytes.Count - 1 OrElse (bytes.Sum(Function(b) CInt(b)) And 255) <> 255 Then Return False
            Dim addressLength = "0123456789".IndexOf(line(1))
            Select Case addressLength
                Case 1, 2, 3
                    addressLength += 1
                    Dim address As Long = 0
                    For i = 1 To addressLength : address = address * 256 + bytes(i) : Next
                    Return Store(address, bytes.Skip(1 + addressLength).Take(bytes.Count - 2 - addressLength))
                Case Else
                    Return True
            End Select
        End If

        ' :count address(2) type data checksum, the byte sum of the whole line being 0
        If bytes(0) <> bytes.Count - 5 OrElse (bytes.Sum(Function(b) CInt(b)) And 255) <> 0 Then Return False
        Dim data = bytes.Skip(4).Take(bytes(0)).ToArray()
        Select Case bytes(3)
            Case 0 : Return Store(upperAddress + bytes(1) * 256 + bytes(2), data)
            Case 2 : upperAddress = (data(0) * 256L + data(1)) * 16
            Case 4 : upperAddress = (data(0) * 256L + data(1)) << 16
        End Select
        Return True
    End Function

    ''' <summary>
    ''' A page frame: PRG/PLB/VER/VLB, page number, ":", sum high, sum low, "=", data. The data
    ''' goes to page number x 1024.
    ''' </summary>
    Private Sub Page(ByVal frame As List(Of Byte))
        If frame.Count < 9 OrElse frame(4) <> AscW(":") OrElse frame(7) <> AscW("=") Then Reply(NAK) : Exit Sub
        Dim data = frame.Skip(8).ToList()
        Dim sum = data.Sum(Function(b) CInt(b)) And &HFFFF
        If sum <> frame(5) * 256 + frame(6) Then Reply(AscW("#")) : Exit Sub
        Dim ok = Store(frame(3) * 1024L, data)
        Reply(If(ok, ACK, AscW("#")))
    End Sub

    ''' <summary>
    ''' Writes the bytes from the address on, or, while verifying, tells whether the flash holds
    ''' them.
    ''' </summary>
    Private Function Store(ByVal address As Long, ByVal data As IEnumerable(Of Byte)) As Boolean
        For Each b In data
            If verifying Then
                Dim stored As Byte
                If Not flash.TryGetValue(address, stored) OrElse stored <> b Then Return False
            Else
                flash(address) = b
                programmed.Add(address)
            End If
            address += 1
        Next
        Return True
    End Function

End Module
