' Declares the results service contract with two operations that each return a DataSet: GetList
' takes zs, crc32 and h, and GetListSS takes ss, hash, rc and h. download calls both through
' GetResultClient and writes the first table of each response to testovanie.dbf.
Namespace vysledky
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="https://testovanie9.iedu.sk/GetResult", ConfigurationName:="vysledky.IGetResult")>  _
    Public Interface IGetResult
        
        <System.ServiceModel.OperationContractAttribute(Action:="https://testovanie9.iedu.sk/GetResult/IGetResult/GetList", ReplyAction:="https://testovanie9.iedu.sk/GetResult/IGetResult/GetListResponse")>  _
        Function GetList(ByVal zs As String, ByVal crc32 As String, ByVal h As String) As System.Data.DataSet
        
        <System.ServiceModel.OperationContractAttribute(Action:="https://testovanie9.iedu.sk/GetResult/IGetResult/GetListSS", ReplyAction:="https://testovanie9.iedu.sk/GetResult/IGetResult/GetListSSResponse")>  _
        Function GetListSS(ByVal ss As String, ByVal hash As String, ByVal rc As String, ByVal h As String) As System.Data.DataSet
    End Interface
End Namespace
