' Stand-in for the two web services that ProfDL.download calls, the code lists (Iciselniky) and the
' test results (IGetResult), serving what data.xml holds at https://localhost:PORT.
Imports System.ServiceModel

''' <summary>
''' Main fills the shared DataSet before opening either host, since both service classes read their
''' tables from it, then sleeps forever so the hosts stay open.
''' </summary>
Module Program
    Friend ReadOnly data As New DataSet

    Sub Main(args() As String)
        data.ReadXml(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.xml"))
        Dim binding As New BasicHttpBinding(BasicHttpSecurityMode.Transport)
        Dim ciselniky As New ServiceHost(GetType(Ciselniky), New Uri("https://localhost:" & args(0) & "/subory/ciselniky.svc"))
        ciselniky.AddServiceEndpoint(GetType(ProfDL.ciselniky.Iciselniky), binding, "")
        ciselniky.Open()
        Dim vysledky As New ServiceHost(GetType(Vysledky), New Uri("https://localhost:" & args(0) & "/getresult.svc"))
        vysledky.AddServiceEndpoint(GetType(ProfDL.vysledky.IGetResult), binding, "")
        vysledky.Open()
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module

Class Ciselniky
    Implements ProfDL.ciselniky.Iciselniky

    Public Function GetCiselnik(id As Integer, h As String) As DataSet Implements ProfDL.ciselniky.Iciselniky.GetCiselnik
        Dim list As DataTable = data.Tables("cis" & id)
        If list Is Nothing Then Throw New FaultException("No code list " & id)
        Dim answer As New DataSet
        answer.Tables.Add(list.Copy())
        Return answer
    End Function
End Class

Class Vysledky
    Implements ProfDL.vysledky.IGetResult

    Public Function GetList(zs As String, crc32 As String, h As String) As DataSet Implements ProfDL.vysledky.IGetResult.GetList
        Return SchoolRows("zs", zs)
    End Function

    Public Function GetListSS(ss As String, hash As String, rc As String, h As String) As DataSet Implements ProfDL.vysledky.IGetResult.GetListSS
        Return SchoolRows("ss", ss)
    End Function

    Private Shared Function SchoolRows(tableName As String, school As String) As DataSet
        Dim results As DataTable = data.Tables(tableName).Clone()
        For Each row As DataRow In data.Tables(tableName).Rows
            If row("skola").ToString = school Then results.ImportRow(row)
        Next
        Dim answer As New DataSet
        answer.Tables.Add(results)
        Return answer
    End Function
End Class
