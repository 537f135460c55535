' Stand-in for the vendor framework's service-model settings (LORVAVEX.PROCNASA.BusinessLayer.CLS_SupportServiceModel):
' the binding and endpoint address of a support service by name.
Imports System.Configuration
Imports System.ServiceModel

Namespace BusinessLayer

    Public Class CLS_SupportServiceModel

        ''' <summary>Endpoint addresses by service name, filled by the host (app setting "ServiceModel.&lt;name&gt;" when absent).</summary>
        Public Shared ReadOnly Addresses As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property WSHttpBinding_ As New WSHttpBinding(SecurityMode.None)
        Public ReadOnly Property EndpointAddress_ As EndpointAddress

        Public Sub New(Name As String)
            Dim address As String = Nothing
            If Not Addresses.TryGetValue(Name, address) Then address = If(ConfigurationManager.AppSettings("ServiceModel." & Name), "http://127.0.0.1:8733/" & Name)
            EndpointAddress_ = New EndpointAddress(address)
        End Sub

    End Class

End Namespace
