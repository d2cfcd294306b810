''' <summary>
''' Writes firmware files of random data in the formats that the program sends.
''' </summary>
Module Firmware

    Function Data(ByVal seed As Integer, Optional ByVal length As Integer = 3000) As Byte()
        Dim bytes(length - 1) As Byte
        Call New Random(seed).NextBytes(bytes)
        Return bytes
    End Function

    Function Save(ByVal name As String, ByVal content As String) As String
        Return SaveBinary(name, Text.Encoding.ASCII.GetBytes(content))
    End Function

    Function SaveBinary(ByVal name As String, ByVal bytes As Byte()) As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "FlashProgrammer.Tests")
        IO.Directory.CreateDirectory(folder)
        Dim file = IO.Path.Combine(folder, name)
        IO.File.WriteAllBytes(file, bytes)
        Return file
    End Function

    ''' <summary>
    ''' S1 (type "1", 16-bit addresses) or S3 (type "3", 32-bit) records of 32 bytes (or perRecord)
    ''' from address &H1000, between an S0 header and the S9 or S7 end record.
    ''' </summary>
    Function SRecords(ByVal bytes As Byte(), ByVal type As Char, Optional ByVal perRecord As Integer = 32) As String
        Dim addressLength = If(type = "1"c, 2, 4)
        Dim lines As New List(Of String) From {SRecord("0", 2, 0, {72, 68, 82})}
        For i = 0 To bytes.Length - 1 Step perRecord
            lines.Add(SRecord(type, addressLength, &H1000 + i, bytes.Skip(i).Take(perRecord)))
        Next
        lines.Add(SRecord(If(type = "1"c, "9", "7"), addressLength, &H1000, {}))
        Return String.Join(vbCrLf, lines) & vbCrLf
    End Function

    Private Function SRecord(ByVal type As String, ByVal addressLength As Integer, ByVal address As Long, ByVal bytes As IEnumerable(Of Byte)) As String
        Dim body As New List(Of Byte) From {CByte(addressLength + bytes.Count + 1)}
        For shift = 8 * (addressLength - 1) To 0 Step -8
            body.Add(CByte((address >> shift) And 255))
        Next
        body.AddRange(bytes)
        body.Add(CByte(255 - (body.Sum(Function(b) CInt(b)) And 255)))
        Return "S" & type & Hex(body)
    End Function

    ''' <summary>
    ''' Intel HEX records of 16 bytes from address &H10000 (an extended linear address record
    ''' first), ending with the end-of-file record.
    ''' </summary>
    Function IntelHex(ByVal bytes As Byte()) As String
        Dim lines As New List(Of String) From {HexRecord(4, 0, {0, 1})}
        For i = 0 To bytes.Length - 1 Step 16
            lines.Add(HexRecord(0, i, bytes.Skip(i).Take(16)))
        Next
        lines.Add(HexRecord(1, 0, {}))
        Return String.Join(vbCrLf, lines) & vbCrLf
    End Function

    Private Function HexRecord(ByVal type As Byte, ByVal address As Integer, ByVal bytes As IEnumerable(Of Byte)) As String
        Dim body As New List(Of Byte) From {CByte(bytes.Count), CByte(address >> 8), CByte(address And 255), type}
        body.AddRange(bytes)
        body.Add(CByte((256 - (body.Sum(Function(b) CInt(b)) And 255)) And 255))
        Return ":" & Hex(body)
    End Function

    Private Function Hex(ByVal bytes As IEnumerable(Of Byte)) As String
        Return String.Concat(bytes.Select(Function(b) b.ToString("X2")))
    End Function

    ''' <summary>
    ''' The text of the file with one checksum spoilt in the given line.
    ''' </summary>
    Function Spoil(ByVal content As String, ByVal line As Integer) As String
        Dim lines = content.Split({vbCrLf}, StringSplitOptions.None)
        Dim last = lines(line).Length - 1
        lines(line) = lines(line).Substring(0, last) & If(lines(line)(last) = "0"c, "1", "0")
        Return String.Join(vbCrLf, lines)
    End Function

End Module
