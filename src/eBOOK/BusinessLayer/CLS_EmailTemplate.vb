Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer

    ''' <summary>E-mail templates (table EmailTemplate), known by their Name.</summary>
    Public Class CLS_EmailTemplate

        ''' <summary>
        ''' Every lookup and save in this class goes to this table, with Id as the key column of
        ''' Update and Insert.
        ''' </summary>
        Private Const TableName As String = "EmailTemplate"

        ''' <summary>
        ''' Stays Nothing until a caller sets it; while it is Nothing, the getter returns the system
        ''' connection string, read anew on each call.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no such template.</summary>
        Public Function GetEmailTemplate(ByVal Id As Integer) As CLS_EmailTemplateInfo
            Return SQLFunctions.FindFirst(Of CLS_EmailTemplateInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        ''' <summary>Nothing when there is no template with that Name.</summary>
        Public Function GetEmailTemplate(ByVal Name As String) As CLS_EmailTemplateInfo
            ' If several rows share a Name, only one of them comes back.
            Return SQLFunctions.FindFirst(Of CLS_EmailTemplateInfo)(TableName, "Name", Name, ConnectionString)
        End Function

        ''' <summary>Adds the template (Id 0) or rewrites it; returns its Id.</summary>
        Public Function Save(ByVal Template As CLS_EmailTemplateInfo) As Integer
            Try
                ' Only an Id above 0 updates the row keyed by Id; an Id of 0 or below inserts a
                ' new row.
                If Template.Id > 0 Then SQLFunctions.Update(TableName, Template, "Id", ConnectionString) Else SQLFunctions.Insert(TableName, Template, "Id", ConnectionString)
                Return Template.Id
            Catch ex As Exception
                ' A failure on either path is written to the console and rethrown as a plain
                ' Exception holding only the message text, so callers see neither the original
                ' exception type nor an inner exception.
                Dim msg As String = String.Format("Error al guardar la plantilla de correo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
