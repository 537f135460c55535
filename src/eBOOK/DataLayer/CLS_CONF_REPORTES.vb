Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' A report record (table CONF_REPORTES) and its questions (table ReportQuestions). Tablero is
    ''' the workspace book of a workspace report; Estatus is "A", or "E" once deleted.
    ''' </summary>
    Public Class CLS_CONF_REPORTES

        Private Const TableName As String = "CONF_REPORTES"
        Public Const Deleted As String = "E"

        Public Property Id As Integer
        Public Property Nombre As String
        Public Property Descripcion As String
        Public Property SentenciaSql As String
        Public Property Tipo As Integer
        Public Property Tablero As Integer
        Public Property Estatus As String = "A"

        Public Shared Function FindBy(Filter As CLS_CONF_REPORTES) As List(Of CLS_CONF_REPORTES)
            Return FindBy(Filter, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function

        ''' <summary>Query by example: filters on the properties that differ from a new instance.</summary>
        Public Shared Function FindBy(Filter As CLS_CONF_REPORTES, ConnectionString As String) As List(Of CLS_CONF_REPORTES)
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString)
        End Function

        Public Function Insert(ConnectionString As String) As Integer
            Return SQLFunctions.Insert(TableName, Me, "Id", ConnectionString)
        End Function

        Public Function Update(ConnectionString As String) As Integer
            Return SQLFunctions.Update(TableName, Me, "Id", ConnectionString)
        End Function

        ''' <summary>The report's questions in the order they were saved.</summary>
        Public Shared Function GetQuestions(ReportId As Integer, ConnectionString As String) As List(Of CLS_ReportQuestionInfo)
            Return SQLFunctions.ToEntities(Of CLS_ReportQuestionInfo)(SqlHelper.ExecuteDatatable("SELECT * FROM ReportQuestions WHERE ReportId = @ReportId ORDER BY Id", ConnectionString, New SqlParameter("@ReportId", ReportId)))
        End Function

        ''' <summary>Replaces the report's questions with these, in this order.</summary>
        Public Shared Sub SaveQuestions(ReportId As Integer, Questions As List(Of CLS_ReportQuestionInfo), ConnectionString As String)
            SqlHelper.ExecuteNonQuery("DELETE FROM ReportQuestions WHERE ReportId = @ReportId", ConnectionString, New SqlParameter("@ReportId", ReportId))
            For Each question As CLS_ReportQuestionInfo In Questions
                question.ReportId = ReportId
                SQLFunctions.Insert("ReportQuestions", question, "Id", ConnectionString)
            Next
        End Sub

    End Class

End Namespace
