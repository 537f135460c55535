' Business-layer facade that forwards the connection string, document id lookup and relational
' field saving to a data-layer object of the same class name. Save performs no data-layer call of
' its own; it only reports named steps to the background callback, with a final "Termino la Tarea"
' step on every path.
Namespace eBOOK.BusinessLayer

    Public Class CLS_INTEGRATOR

        ''' <summary>
        ''' One data-layer instance per business object; the connection string lives on it, so
        ''' setting ConnectionString here affects only calls made through this instance.
        ''' </summary>
        Private Puente As DataLayer.CLS_INTEGRATOR = New DataLayer.CLS_INTEGRATOR()

#Region " Metodos Públicos "

        Public Property ConnectionString() As String
            Get
                Return Puente.ConnectionString
            End Get
            Set(ByVal value As String)
                Puente.ConnectionString = value
            End Set
        End Property


        Public Sub Save(ByVal Callback As PROCNASA.BackgroundTask.CLS_BackgroundCallBack)
            Try
                Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                    .StepCustom = "Guardar..."})

                Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                    .StepCustom = "Guardado Finalizado..."})

            Catch ex As Exception
                ' The error step carries the exception text in MssgError, and the Finally block
                ' still fires afterwards, so a listener sees an error step followed by the
                ' termination step.
                Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                    .StepCustom = "Error al Guardar",
                    .MssgError = String.Format("Error al Guardar {0}", ex.Message)})
            Finally
                Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {
                    .StepCustom = "Termino la Tarea"})

            End Try
        End Sub


        Public Function GetDocumentId(ByVal BookName As String, ByVal Filter As String) As Integer
            ' Lookup is delegated unchanged to the data layer with the book name and filter text.
            Return Puente.GetDocumentId(BookName, Filter)
        End Function

#End Region

#Region " Campos Relacionales "

        Public Sub SaveRelationalFieldValue(ByVal BookName As String, ByVal dt As DataTable)
            Puente.SaveRelationalFieldValue(BookName, dt)
        End Sub

#End Region

    End Class

End Namespace
