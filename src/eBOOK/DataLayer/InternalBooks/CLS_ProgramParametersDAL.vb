Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>Program parameters: the rows of the ProgramParameters book's fixed header table.</summary>
    Public Class CLS_ProgramParametersDAL

        ''' <summary>
        ''' SQLFunctions calls receive this constant; the hand-written queries below spell
        ''' ProgramParameters out, so a rename must touch both.
        ''' </summary>
        Private Const TableName As String = "ProgramParameters"

        ''' <summary>
        ''' Stays Nothing until set, which means the system connection is used.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Only a Nothing value falls back to the system connection string.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_ProgramParametersInfo
            ' Maps a row that was already read, with no database access, so the connection is not
            ' used.
            Return SQLFunctions.ToEntity(Of CLS_ProgramParametersInfo)(Row)
        End Function

        ''' <summary>Nothing when there is no such parameter.</summary>
        Public Function GetEntityObjects(ByVal Id As Integer) As CLS_ProgramParametersInfo
            ' The lookup is on the Id column only; a missing Id gives Nothing.
            Return SQLFunctions.FindFirst(Of CLS_ProgramParametersInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        ''' <summary>The parameter of that name in the procedure; Nothing when there is none.</summary>
        Public Function GetEntityObjects(ByVal Name As String, ByVal ProcedureId As Integer) As CLS_ProgramParametersInfo
            ' Both Name and ProcedureId must match; FirstOrDefault keeps one row and gives Nothing
            ' when none match.
            Return SQLFunctions.ToEntities(Of CLS_ProgramParametersInfo)(SqlHelper.ExecuteDatatable("SELECT * FROM ProgramParameters WHERE Name = @Name AND ProcedureId = @ProcedureId", ConnectionString,
                New SqlParameter("@Name", Name), New SqlParameter("@ProcedureId", ProcedureId))).FirstOrDefault
        End Function

        Public Function GetEntityObjects() As List(Of CLS_ProgramParametersInfo)
            ' Passes Nothing as the filter entity to FindBy.
            Return SQLFunctions.FindBy(Of CLS_ProgramParametersInfo)(TableName, Nothing, ConnectionString)
        End Function

        ''' <summary>The parameters of a procedure.</summary>
        Public Function GetEntityObjectsList(ByVal ProcedureId As Integer) As List(Of CLS_ProgramParametersInfo)
            ' Results are in ID order; a procedure without parameters gives an empty list.
            Return SQLFunctions.ToEntities(Of CLS_ProgramParametersInfo)(SqlHelper.ExecuteDatatable("SELECT * FROM ProgramParameters WHERE ProcedureId = @ProcedureId ORDER BY ID", ConnectionString, New SqlParameter("@ProcedureId", ProcedureId)))
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal Info As CLS_ProgramParametersInfo) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function Update(ByVal Info As CLS_ProgramParametersInfo) As Integer
            ' "Id" is the key column that SQLFunctions uses to match the row.
            Return SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the rows removed.</summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            ' Returns 0 when no row has that ID.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM ProgramParameters WHERE ID = @Id", ConnectionString, New SqlParameter("@Id", Id))
        End Function

        Public Function GetSimpleTableHelp() As DataTable
            ' Only four columns, ordered by Name, returned as a raw table rather than as entities.
            Return SqlHelper.ExecuteDatatable("SELECT ID, Name, Description, ProcedureId FROM ProgramParameters ORDER BY Name", ConnectionString)
        End Function

    End Class

End Namespace
