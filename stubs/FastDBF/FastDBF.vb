' Stand-in for the outside DBF library that download.vb imports as ProfDL.SocialExplorer.IO.FastDBF.
' It holds only what download.vb calls and writes a plain dBASE III table (no memo fields).
Imports System.Globalization
Imports System.IO

Namespace SocialExplorer.IO.FastDBF

    Public Class DbfColumn
        Public Enum DbfColumnType
            Character
            Number
        End Enum

        Friend ReadOnly Name As String, ColumnType As DbfColumnType, Length As Integer, DecimalCount As Integer

        Public Sub New(name As String, type As DbfColumnType, length As Integer, decimals As Integer)
            Me.Name = name
            ColumnType = type
            Me.Length = length
            DecimalCount = decimals
        End Sub
    End Class

    Public Class DbfHeader
        Friend ReadOnly Columns As New List(Of DbfColumn)

        Public Sub AddColumn(column As DbfColumn)
            Columns.Add(column)
        End Sub
    End Class

    Public Class DbfRecord
        Friend Values() As String

        Public Sub New(header As DbfHeader)
            ReDim Values(header.Columns.Count - 1)
        End Sub

        ''' <summary>The value of field index, counting from 0 in the order the fields were added.</summary>
        Public WriteOnly Property Item(index As Integer) As String
            Set(value As String)
                Values(index) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Writes one table: Create opens the file, Write formats each record, Close writes the header with
    ''' the record count, the records and the end mark.
    ''' </summary>
    Public Class DbfFile
        Public ReadOnly Header As New DbfHeader
        Private ReadOnly encoding As Text.Encoding
        Private ReadOnly records As New MemoryStream
        Private recordCount As Integer
        Private stream As FileStream

        Public Sub New(encoding As Text.Encoding)
            Me.encoding = encoding
        End Sub

        Public Sub Create(path As String)
            stream = New FileStream(path, FileMode.Create)
        End Sub

        ''' <summary>Appends record; clearAfterWrite empties its values once they are written.</summary>
        Public Sub Write(record As DbfRecord, clearAfterWrite As Boolean)
            ' Records collect in memory until Close, unlike FastDBF, which writes each record to
            ' its file during Write; here the file stays empty until Close runs, and a table that
            ' is never closed gets no content.
            records.WriteByte(&H20) ' not deleted
            For i As Integer = 0 To Header.Columns.Count - 1
                Dim column As DbfColumn = Header.Columns(i)
                Dim text As String = If(record.Values(i), "")
                If column.ColumnType = DbfColumn.DbfColumnType.Number AndAlso text.Trim <> "" Then
                    text = Decimal.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture).ToString("F" & column.DecimalCount, CultureInfo.InvariantCulture)
                    If text.Length > column.Length Then Throw New OverflowException(text & " does not fit " & column.Name)
                    text = text.PadLeft(column.Length)
                End If
                Dim bytes() As Byte = encoding.GetBytes(text.PadRight(column.Length))
                records.Write(bytes, 0, column.Length)
            Next
            recordCount += 1
            If clearAfterWrite Then Array.Clear(record.Values, 0, record.Values.Length)
        End Sub

        Public Sub Close()
            Dim w As New BinaryWriter(stream)
            Dim recordLength As Integer = 1
            For Each column As DbfColumn In Header.Columns
                recordLength += column.Length
            Next
            w.Write(CByte(3))
            w.Write(New Byte() {CByte(Now.Year - 1900), CByte(Now.Month), CByte(Now.Day)})
            w.Write(recordCount)
            w.Write(CShort(32 * Header.Columns.Count + 33))
            w.Write(CShort(recordLength))
            w.Write(New Byte(19) {})
            For Each column As DbfColumn In Header.Columns
                Dim name(10) As Byte
                encoding.GetBytes(column.Name, 0, Math.Min(column.Name.Length, 10), name, 0)
                w.Write(name)
                w.Write(CByte(If(column.ColumnType = DbfColumn.DbfColumnType.Number, AscW("N"), AscW("C"))))
                w.Write(0)
                w.Write(New Byte() {CByte(column.Length), CByte(column.DecimalCount)})
                w.Write(New Byte(13) {})
            Next
            w.Write(CByte(&HD))
            w.Write(records.ToArray())
            w.Write(CByte(&H1A))
            w.Close()
        End Sub
    End Class
End Namespace
