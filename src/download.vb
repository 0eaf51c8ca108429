' Downloads a DataSet from one of two SOAP services and saves its first table as a DBF file in the
' folder p, using Windows code page 1250. All three public functions follow the same sequence:
' build an HTTPS BasicHttpBinding client, call the service, close the client, create the file,
' define one DBF field per table column, then write every row. Each function returns 0 on success.
' If any step throws, it instead returns the number of the stage it had reached (1 to 5), so the
' caller can tell which step failed without seeing the exception.
Imports System.Data
Imports ProfDL.SocialExplorer.IO.FastDBF
Imports System.ServiceModel

Public Class download
    ''' <summary>
    ''' Fetches the code list for id, passing h through, and writes it to a file whose name is
    ''' chosen by id. The stages are 1 for the service call, 2 for creating the file, 3 for the
    ''' header, 4 for the records and 5 for closing.
    ''' </summary>
    Public Function GetFile(id As Integer, h As String, p As String) As Integer
        ' e holds the last stage started and is copied into r only in the Catch, so a failure
        ' while writing rows returns 4 and a clean run leaves r at 0.
        Dim r As Integer, e As Integer ' r=0 je ok, r>0 kod zastavenia v programe
        r = 0
        e = 0

        Try

            e = 1
            ' stiahnut ciselnik
            Dim endpointAddress As EndpointAddress = New EndpointAddress(If(Environment.GetEnvironmentVariable("PROFDL_CISELNIKY_URL"), "https://www.svs.edu.sk/subory/ciselniky.svc"))
            Dim b As BasicHttpBinding = New BasicHttpBinding
            b.Name = "Dlbinding"
            b.CloseTimeout = TimeSpan.FromMinutes(1)
            b.OpenTimeout = TimeSpan.FromMinutes(1)
            ' Only receiving is allowed 10 minutes; opening, sending and closing each fail after 1
            ' minute.
            b.ReceiveTimeout = TimeSpan.FromMinutes(10)
            b.SendTimeout = TimeSpan.FromMinutes(1)
            ' A response larger than 5,000,000 bytes is rejected by the binding, and that
            ' exception surfaces as return code 1.
            b.MaxReceivedMessageSize = 5000000
            ' Transport mode accepts only https addresses, so an http value in the environment
            ' variable makes the client setup or the call throw, returning 1.
            b.Security.Mode = BasicHttpSecurityMode.Transport

            Dim clientCiselniky As ProfDL.ciselniky.IciselnikyClient = New ProfDL.ciselniky.IciselnikyClient(b, endpointAddress)
            Dim dcis As DataSet = clientCiselniky.GetCiselnik(id, h)
            ' Closing here, before any file work, releases the connection even if a later stage
            ' fails; if GetCiselnik itself throws, Close is skipped.
            clientCiselniky.Close()
            e = 2
            Dim polecis As String
            polecis = ""
            Select Case id
                Case 1
                    polecis = "cis_vaz.dbf"
                Case 2
                    polecis = "cis_odb.dbf"
                Case 3
                    polecis = "cis_zs.dbf"
                Case 4
                    polecis = "cis_stat.dbf"
                Case Else
                    ' Any id outside 1 to 4, such as 0, a negative value or 5 and above, is saved
                    ' as cis_ss.dbf.
                    polecis = "cis_ss.dbf"
            End Select
            Dim ftab As New DbfFile(System.Text.Encoding.GetEncoding(1250))
            ' A backslash is inserted only when p lacks a trailing one, so p = "C:\data" and p =
            ' "C:\data\" both give C:\data\cis_vaz.dbf for id 1.
            ftab.Create(p & IIf(Right(p, 1) <> "\", "\", "") & polecis)
            ' polei is the index of the column whose name is ID in any letter case; -1 means there
            ' is none, so the record loop skips no column.
            Dim polei As Integer = -1
            Dim rzaznamov As Integer = 0
            Dim fhead As DbfColumn.DbfColumnType
            Dim fheadsize As Integer
            Dim fheaddes As Integer
            fheadsize = 0
            fheaddes = 0
            e = 3
            ' Builds the DBF header from the first table only, turning string columns into
            ' Character fields sized by MaxLength and decimal columns into Number fields 5 wide.
            For veta = 0 To dcis.Tables(0).Columns.Count - 1
                If dcis.Tables(0).Columns(veta).ColumnName.ToUpper = "ID" Then
                    polei = veta
                Else
                    ' Select Case True runs the first branch whose condition holds.
                    Select Case True
                        Case dcis.Tables(0).Columns(veta).DataType Is GetType(System.String)
                            fhead = DbfColumn.DbfColumnType.Character
                            fheadsize = dcis.Tables(0).Columns(veta).MaxLength
                            fheaddes = 0
                        Case dcis.Tables(0).Columns(veta).DataType Is GetType(System.Decimal)
                            fhead = DbfColumn.DbfColumnType.Number
                            fheadsize = 5
                            ' Decimal places depend on the column name: the first two name groups
                            ' get none, and the triedy group gets 2.
                            Select Case dcis.Tables(0).Columns(veta).ColumnName.Trim

                                ' cis_vaz.dbf
                                Case "plan", "plan_st", "plandv"
                                    fheaddes = 0
                                Case "skutocnost", "skut2", "skutoc_t", "skut_t2", "prijati", "zmeny"
                                    fheaddes = 0

                                    'cis_ss.dbf
                                Case "triedy", "triedy1", "triedy2", "triedy3"
                                    fheaddes = 2
                                Case Else
                            End Select
                    End Select
                    Dim hcolumn As DbfColumn
                    ' Names are trimmed before becoming DBF field names; GetList and GetListSS
                    ' trim them the same way.
                    hcolumn = New DbfColumn(dcis.Tables(0).Columns(veta).ColumnName.Trim, fhead, fheadsize, fheaddes)
                    ftab.Header.AddColumn(hcolumn)
                End If
            Next
            e = 4
            For m As Integer = 0 To dcis.Tables(0).Rows.Count - 1
                Dim hrecord As DbfRecord
                hrecord = New DbfRecord(ftab.Header)
                Dim veta1 As Integer
                veta1 = 0
                ' veta1 is the DBF field index and advances only for columns added to the header,
                ' keeping source and field in step: with columns ID, a and b, source column 1 goes
                ' to field 0 and column 2 to field 1.
                For c As Integer = 0 To dcis.Tables(0).Columns.Count - 1
                    If c <> polei Then
                        ' rzaznamov moves in step with m. The invariant culture writes a decimal
                        ' such as 12.5 as "12.5" whatever the machine's regional settings.
                        hrecord.Item(veta1) = Convert.ToString(dcis.Tables(0).Rows.Item(rzaznamov).Item(c), System.Globalization.CultureInfo.InvariantCulture)
                        veta1 = veta1 + 1
                    End If
                Next
                ftab.Write(hrecord, True)
                rzaznamov = rzaznamov + 1
            Next
            e = 5
            ' A failure while closing returns 5, even though every row has already been passed to
            ' Write.
            ftab.Close()


        Catch ex As Exception
            ' The exception itself is discarded; only the stage number reaches the caller.
            r = e
        End Try
        Return r
    End Function
    ''' <summary>
    ''' Fetches results for zs, crc32 and h and writes them to testovanie.dbf in p. Unlike GetFile,
    ''' it keeps every column, including any named ID.
    ''' </summary>
    Public Function GetList(zs As String, crc32 As String, h As String, p As String) As Integer
        Dim r As Integer, e As Integer ' r=0 je ok, r>0 kod zastavenia v programe
        r = 0
        e = 0

        Try

            e = 1
            ' PROFDL_VYSLEDKY_URL overrides the results service address; GetListSS reads the same
            ' variable, so both functions reach the same service.
            Dim endpointAddress As EndpointAddress = New EndpointAddress(If(Environment.GetEnvironmentVariable("PROFDL_VYSLEDKY_URL"), "https://testovanie9.iedu.sk/getresult.svc"))
            Dim b As BasicHttpBinding = New BasicHttpBinding
            b.Name = "Dlbinding"
            b.CloseTimeout = TimeSpan.FromMinutes(1)
            b.OpenTimeout = TimeSpan.FromMinutes(1)
            b.ReceiveTimeout = TimeSpan.FromMinutes(10)
            b.SendTimeout = TimeSpan.FromMinutes(1)
            b.MaxReceivedMessageSize = 5000000
            b.Security.Mode = BasicHttpSecurityMode.Transport

            Dim clientGetList As ProfDL.vysledky.GetResultClient = New ProfDL.vysledky.GetResultClient(b, endpointAddress)
            Dim dprihla As DataSet = clientGetList.GetList(zs, crc32, h)
            clientGetList.Close()
            e = 2
            Dim poletab As String
            poletab = ""
            ' The file name is fixed and shared with GetListSS, so both functions write to the
            ' same path in p.
            poletab = "testovanie.dbf"
            Dim ftab As New DbfFile(System.Text.Encoding.GetEncoding(1250))
            ftab.Create(p & IIf(Right(p, 1) <> "\", "\", "") & poletab)

            Dim rzaznamov As Integer = 0
            Dim fhead As DbfColumn.DbfColumnType
            Dim fheadsize As Integer
            Dim fheaddes As Integer
            fheadsize = 0
            fheaddes = 0
            e = 3
            For veta = 0 To dprihla.Tables(0).Columns.Count - 1
                Select Case True
                    Case dprihla.Tables(0).Columns(veta).DataType Is GetType(System.String)
                        fhead = DbfColumn.DbfColumnType.Character
                        fheadsize = dprihla.Tables(0).Columns(veta).MaxLength
                        fheaddes = 0
                    Case dprihla.Tables(0).Columns(veta).DataType Is GetType(System.Decimal)
                        fhead = DbfColumn.DbfColumnType.Number
                        ' Decimal widths are chosen by name: z1 to z10 become 3-digit integers,
                        ' and monitor1 to monitor4 become 6 wide with 2 decimals, for example
                        ' 85.25.
                        Select Case dprihla.Tables(0).Columns(veta).ColumnName.Trim
                            Case "z1", "z2", "z3", "z4", "z5", "z6", "z7", "z8", "z9", "z10"
                                fheadsize = 3
                                fheaddes = 0
                            Case "monitor1", "monitor2", "monitor3", "monitor4"
                                fheadsize = 6
                                fheaddes = 2
                            Case Else
                        End Select
                End Select
                Dim hcolumn As DbfColumn
                hcolumn = New DbfColumn(dprihla.Tables(0).Columns(veta).ColumnName.Trim, fhead, fheadsize, fheaddes)
                ftab.Header.AddColumn(hcolumn)
            Next
            e = 4
            For m As Integer = 0 To dprihla.Tables(0).Rows.Count - 1
                Dim hrecord As DbfRecord
                hrecord = New DbfRecord(ftab.Header)
                Dim veta1 As Integer
                veta1 = 0
                ' No column is skipped here, so veta1 always equals c and each source column maps
                ' to the field with the same index.
                For c As Integer = 0 To dprihla.Tables(0).Columns.Count - 1
                    hrecord.Item(veta1) = Convert.ToString(dprihla.Tables(0).Rows.Item(rzaznamov).Item(c), System.Globalization.CultureInfo.InvariantCulture)
                    veta1 = veta1 + 1
                Next
                ftab.Write(hrecord, True)
                rzaznamov = rzaznamov + 1
            Next
            e = 5
            ftab.Close()


        Catch ex As Exception
            ' Stage numbers match GetFile: 1 for the service, 2 for the file, 3 for the header, 4
            ' for the rows and 5 for closing.
            r = e
        End Try
        Return r
    End Function
    ''' <summary>
    ''' Follows the same flow as GetList but calls GetListSS with ss, hash, rc and h, and sizes
    ''' every decimal column the same way instead of by name.
    ''' </summary>
    Public Function GetListSS(ss As String, hash As String, rc As String, h As String, p As String) As Integer
        Dim r As Integer, e As Integer ' r=0 je ok, r>0 kod zastavenia v programe
        r = 0
        e = 0

        Try

            e = 1
            Dim endpointAddress As EndpointAddress = New EndpointAddress(If(Environment.GetEnvironmentVariable("PROFDL_VYSLEDKY_URL"), "https://testovanie9.iedu.sk/getresult.svc"))
            Dim b As BasicHttpBinding = New BasicHttpBinding
            b.Name = "Dlbinding"
            b.CloseTimeout = TimeSpan.FromMinutes(1)
            b.OpenTimeout = TimeSpan.FromMinutes(1)
            b.ReceiveTimeout = TimeSpan.FromMinutes(10)
            b.SendTimeout = TimeSpan.FromMinutes(1)
            b.MaxReceivedMessageSize = 5000000
            b.Security.Mode = BasicHttpSecurityMode.Transport

            Dim clientGetList As ProfDL.vysledky.GetResultClient = New ProfDL.vysledky.GetResultClient(b, endpointAddress)
            Dim dprihla As DataSet = clientGetList.GetListSS(ss, hash, rc, h)
            clientGetList.Close()
            e = 2
            Dim poletab As String
            poletab = ""
            poletab = "testovanie.dbf"
            Dim ftab As New DbfFile(System.Text.Encoding.GetEncoding(1250))
            ftab.Create(p & IIf(Right(p, 1) <> "\", "\", "") & poletab)

            Dim rzaznamov As Integer = 0
            Dim fhead As DbfColumn.DbfColumnType
            Dim fheadsize As Integer
            Dim fheaddes As Integer
            fheadsize = 0
            fheaddes = 0
            e = 3
            For veta = 0 To dprihla.Tables(0).Columns.Count - 1
                Select Case True
                    Case dprihla.Tables(0).Columns(veta).DataType Is GetType(System.String)
                        fhead = DbfColumn.DbfColumnType.Character
                        fheadsize = dprihla.Tables(0).Columns(veta).MaxLength
                        fheaddes = 0
                    Case dprihla.Tables(0).Columns(veta).DataType Is GetType(System.Decimal)
                        ' Every decimal column gets width 6 with 2 decimals, the same format as
                        ' the monitor columns in GetList, so a value like 999.99 uses all six
                        ' characters.
                        fhead = DbfColumn.DbfColumnType.Number
                        fheadsize = 6
                        fheaddes = 2
                End Select
                Dim hcolumn As DbfColumn
                hcolumn = New DbfColumn(dprihla.Tables(0).Columns(veta).ColumnName.Trim, fhead, fheadsize, fheaddes)
                ftab.Header.AddColumn(hcolumn)
            Next
            e = 4
            For m As Integer = 0 To dprihla.Tables(0).Rows.Count - 1
                Dim hrecord As DbfRecord
                hrecord = New DbfRecord(ftab.Header)
                Dim veta1 As Integer
                veta1 = 0
                For c As Integer = 0 To dprihla.Tables(0).Columns.Count - 1
                    ' As in GetList, every column is written and the field index equals the column
                    ' index.
                    hrecord.Item(veta1) = Convert.ToString(dprihla.Tables(0).Rows.Item(rzaznamov).Item(c), System.Globalization.CultureInfo.InvariantCulture)
                    veta1 = veta1 + 1
                Next
                ftab.Write(hrecord, True)
                rzaznamov = rzaznamov + 1
            Next
            e = 5
            ftab.Close()


        Catch ex As Exception
            ' Only the stage number is returned; the exception is dropped.
            r = e
        End Try
        Return r
    End Function
End Class
