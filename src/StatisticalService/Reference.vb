'------------------------------------------------------------------------------
' Client of the statistics service (service reference StatisticalService): only the operation the
' library calls.
'------------------------------------------------------------------------------

Namespace StatisticalService

    ''' <summary>
    ''' ConfigurationName is the name that endpoint configuration uses to refer to this contract.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="StatisticalService.IService")>
    Public Interface IService

        ''' <summary>
        ''' Action and ReplyAction are the SOAP action URIs the service matches, so they must equal
        ''' the service's own contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/SaveStatistics", ReplyAction:="http://tempuri.org/IService/SaveStatisticsResponse")>
        Function SaveStatistics(ByVal data As String) As Integer()

    End Interface

    Partial Public Class ServiceClient
        Inherits System.ServiceModel.ClientBase(Of IService)
        Implements IService

        ''' <summary>
        ''' The caller supplies both the binding and the address, so no configuration entry is
        ''' needed.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Public Function SaveStatistics(ByVal data As String) As Integer() Implements IService.SaveStatistics
            ' The call goes through ClientBase's channel; a service fault or a transport error is
            ' thrown here as an exception.
            Return MyBase.Channel.SaveStatistics(data)
        End Function

    End Class

End Namespace
