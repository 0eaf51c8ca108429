' Runs one job of ProfDL.download as the command line says, prints the number it returns and exits with it:
'   GetFile ID H FOLDER | GetList ZS CRC32 H FOLDER | GetListSS SS HASH RC H FOLDER
Module Program
    Function Main(a() As String) As Integer
        Dim d As New ProfDL.download
        Dim r As Integer
        Select Case a(0)
            Case "GetFile"
                r = d.GetFile(CInt(a(1)), a(2), a(3))
            Case "GetList"
                r = d.GetList(a(1), a(2), a(3), a(4))
            Case "GetListSS"
                r = d.GetListSS(a(1), a(2), a(3), a(4), a(5))
        End Select
        Console.WriteLine(r)
        Return r
    End Function
End Module
