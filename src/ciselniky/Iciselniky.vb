' Declares the code-list service contract: GetCiselnik sends an integer id and a string h to the
' SOAP action below and returns a DataSet, which download.GetFile saves as DBF.
Namespace ciselniky
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="https://www.svs.edu.sk/subory/ciselniky", ConfigurationName:="ciselniky.Iciselniky")>  _
    Public Interface Iciselniky
        
        <System.ServiceModel.OperationContractAttribute(Action:="https://www.svs.edu.sk/subory/ciselniky/Iciselniky/GetCiselnik", ReplyAction:="https://www.svs.edu.sk/subory/ciselniky/Iciselniky/GetCiselnikResponse")>  _
        Function GetCiselnik(ByVal id As Integer, ByVal h As String) As System.Data.DataSet
    End Interface
End Namespace
