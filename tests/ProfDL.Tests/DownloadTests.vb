Imports System.Globalization
Imports System.IO
Imports Xunit

' Run through stubs/run, so that download reaches the stand-in services and their data.xml.
Public Class DownloadTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test writes into its own empty temporary
    ''' folder, which Dispose deletes with everything in it.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly jobs As New ProfDL.download

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>Runs job on this thread under culture, as on a machine with those regional settings.</summary>
    Private Shared Function RunIn(culture As String, job As Func(Of Integer)) As Integer
        ' The previous culture is restored in Finally, so a job that throws does not leave later
        ' code on this thread running under the test culture.
        Dim before As CultureInfo = CultureInfo.CurrentCulture
        CultureInfo.CurrentCulture = New CultureInfo(culture)
        Try
            Return job()
        Finally
            CultureInfo.CurrentCulture = before
        End Try
    End Function

    <Fact>
    Public Sub GetFileWritesCodeListWithoutIdColumn()
        ' Runs under the test runner's own culture; 0 is the status these tests treat as success,
        ' and id 1 is expected to produce cis_vaz.dbf.
        Assert.Equal(0, jobs.GetFile(1, "h", folder))
        Dim table As New DbfTable(Path.Combine(folder, "cis_vaz.dbf"))
        Assert.Equal({"kod C6.0", "nazov C20.0", "plan N5.0", "skutocnost N5.0"}, table.Fields)
        Assert.Equal(2, table.Records.Count)
        Assert.Equal({"6317", "Obchodná akadémia", "60", "64"}, table.Records(1))
    End Sub

    <Theory, InlineData("en-US"), InlineData("sk-SK")>
    Public Sub GetListWritesTheAskedSchoolsResults(culture As String)
        ' Running under both en-US and sk-SK, whose decimal separator is a comma, checks that
        ' written numbers keep a point either way, as in 83.33.
        Assert.Equal(0, RunIn(culture, Function() jobs.GetList("100", "crc", "h", folder)))
        Dim table As New DbfTable(Path.Combine(folder, "testovanie.dbf"))
        Assert.Equal({"ID C6.0", "skola C6.0", "meno C20.0", "z1 N3.0", "monitor1 N6.2"}, table.Fields)
        Assert.Equal(2, table.Records.Count)
        ' Ž, ô and š must survive writing and being read back through code page 1250.
        Assert.Equal({"Z1", "100", "Žofia Kôšová", "25", "83.33"}, table.Records(0))
    End Sub

    <Theory, InlineData("en-US"), InlineData("sk-SK")>
    Public Sub GetListSSWritesDecimalsAsSixWithTwoDecimals(culture As String)
        Assert.Equal(0, RunIn(culture, Function() jobs.GetListSS("300", "hash", "rc", "h", folder)))
        Dim table As New DbfTable(Path.Combine(folder, "testovanie.dbf"))
        ' Both N6.2 columns are expected to come back with exactly two decimals, as in 71.50.
        Assert.Equal({"ID C6.0", "skola C6.0", "meno C20.0", "sj N6.2", "mat N6.2"}, table.Fields)
        Assert.Equal({"S1", "300", "Ľubica Hrčková", "71.50", "64.25"}, Assert.Single(table.Records))
    End Sub

    <Theory>
    <InlineData(2, "cis_odb.dbf", "nazov C20.0", "Ekonomika")>
    <InlineData(3, "cis_zs.dbf", "nazov C20.0", "ZŠ Žilina")>
    <InlineData(4, "cis_stat.dbf", "nazov C20.0", "Slovensko")>
    <InlineData(5, "cis_ss.dbf", "nazov C20.0 triedy N5.2", "SOŠ Košice 2.50")>
    Public Sub GetFileNamesEachCodeListAndLeavesOutItsId(id As Integer, file As String, fields As String, first As String)
        Assert.Equal(0, RunIn("sk-SK", Function() jobs.GetFile(id, "h", folder)))
        Dim table As New DbfTable(Path.Combine(folder, file))
        Assert.Equal(fields, String.Join(" ", table.Fields))
        Assert.Equal(first, String.Join(" ", table.Records(0)))
    End Sub

    <Fact>
    Public Sub FailuresReturnTheirStep()
        Assert.Equal(1, jobs.GetFile(9, "h", folder))
        Assert.Equal(2, jobs.GetFile(1, "h", Path.Combine(folder, "missing")))
    End Sub
End Class
