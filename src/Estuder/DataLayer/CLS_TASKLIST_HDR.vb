Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.DataLayer

    ''' <summary>
    ''' Task list headers (table TASKLIST_HDR).
    ''' </summary>
    Public Class CLS_TASKLIST_HDR

        Private Const TableName As String = "TASKLIST_HDR"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The list, or Nothing when there is none with that Id.</summary>
        Public Function GetTaskList(TaskId As Integer) As CLS_TaskListInfo
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM TASKLIST_HDR WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", TaskId))
            Return SQLFunctions.ToEntities(Of CLS_TaskListInfo)(table).FirstOrDefault
        End Function

        ''' <summary>Returns the new Id, which it also sets on the list.</summary>
        Public Function Insert(TaskList As CLS_TaskListInfo) As Integer
            Return SQLFunctions.Insert(TableName, TaskList, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function Update(TaskList As CLS_TaskListInfo) As Integer
            Return SQLFunctions.Update(TableName, TaskList, "Id", ConnectionString)
        End Function

        Public Function Delete(TaskListId As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery("DELETE FROM TASKLIST_HDR WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", TaskListId))
        End Function

        ''' <summary>The Id of the list with that name, 0 when there is none.</summary>
        Public Function GetTaskListId(Name As String) As Integer
            Dim value = SqlHelper.ExecuteScalar("SELECT Id FROM TASKLIST_HDR WHERE Name = @Name", ConnectionString, New SqlParameter("@Name", Name))
            Return If(value Is Nothing OrElse IsDBNull(value), 0, CInt(value))
        End Function

        ''' <summary>The name of the list, an empty string when there is none.</summary>
        Public Function GetTaskListName(Id As Integer) As String
            Return Convert.ToString(SqlHelper.ExecuteScalar("SELECT Name FROM TASKLIST_HDR WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id)))
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Id, Code, Name, Description FROM TASKLIST_HDR ORDER BY Name", ConnectionString)
        End Function

        Public Function FindBy(TaskList As CLS_TaskListInfo) As List(Of CLS_TaskListInfo)
            Return SQLFunctions.FindBy(TableName, TaskList, ConnectionString)
        End Function

    End Class

End Namespace
