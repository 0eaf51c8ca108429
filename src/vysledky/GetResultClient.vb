Namespace vysledky
    
    ''' <summary>
    ''' Client for the test result service, written as IciselnikyClient is for Iciselniky.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class GetResultClient
        Inherits System.ServiceModel.ClientBase(Of ProfDL.vysledky.IGetResult)
        Implements ProfDL.vysledky.IGetResult
        
        ''' <summary>
        ''' Binding and address come from the caller alone, so no endpoint is looked up in
        ''' configuration.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Forwards the call through the channel and returns the DataSet the service sends back; a
        ''' fault raised by the service arrives here as an exception from this call.
        ''' </summary>
        Public Function GetList(ByVal zs As String, ByVal crc32 As String, ByVal h As String) As System.Data.DataSet Implements ProfDL.vysledky.IGetResult.GetList
            Return MyBase.Channel.GetList(zs, crc32, h)
        End Function
        
        ''' <summary>
        ''' Passes its four arguments to the service in the same order; results and faults come back
        ''' as in GetList.
        ''' </summary>
        Public Function GetListSS(ByVal ss As String, ByVal hash As String, ByVal rc As String, ByVal h As String) As System.Data.DataSet Implements ProfDL.vysledky.IGetResult.GetListSS
            Return MyBase.Channel.GetListSS(ss, hash, rc, h)
        End Function
    End Class
End Namespace
