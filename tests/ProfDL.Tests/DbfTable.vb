Imports System.IO

''' <summary>Reads a written DBF table back: its fields as "name Tlength.decimals" and its records' values, trimmed.</summary>
Class DbfTable
    Public ReadOnly Fields As New List(Of String)
    Public ReadOnly Records As New List(Of String())

    Sub New(path As String)
        Dim d() As Byte = File.ReadAllBytes(path)
        ' Reads the dBASE header: the record count as a little-endian Int32 at byte 4, then the
        ' header and record lengths as Int16 at bytes 8 and 10.
        Dim count As Integer = BitConverter.ToInt32(d, 4)
        Dim headerLength As Integer = BitConverter.ToInt16(d, 8), recordLength As Integer = BitConverter.ToInt16(d, 10)
        ' Checks the version byte, the 0x0D that ends the field list, and the 0x1A right after the
        ' last record, so a wrong count or record length fails here.
        Xunit.Assert.Equal(New Byte() {3, &HD, &H1A}, New Byte() {d(0), d(headerLength - 1), d(headerLength + count * recordLength)})
        Dim lengths As New List(Of Integer)
        ' Descriptors are 32 bytes each; stopping at headerLength - 2 skips the terminator, e.g. 4
        ' fields give a 161-byte header and f runs 32, 64, 96, 128.
        For f As Integer = 32 To headerLength - 2 Step 32
            Fields.Add(Text.Encoding.ASCII.GetString(d, f, 11).TrimEnd(ChrW(0)) & " " & ChrW(d(f + 11)) & d(f + 16) & "." & d(f + 17))
            lengths.Add(d(f + 16))
        Next
        For r As Integer = 0 To count - 1
            ' The + 1 skips each record's deletion flag.
            Dim at As Integer = headerLength + r * recordLength + 1
            Dim values(lengths.Count - 1) As String
            For i As Integer = 0 To lengths.Count - 1
                values(i) = Text.Encoding.GetEncoding(1250).GetString(d, at, lengths(i)).Trim
                at += lengths(i)
            Next
            Records.Add(values)
        Next
    End Sub
End Class
