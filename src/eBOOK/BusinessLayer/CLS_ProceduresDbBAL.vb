Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer

    ''' <summary>Database procedures run from the menu (table ProceduresDb), known by Code and by Name.</summary>
    Public Class CLS_ProceduresDbBAL

        Private Const TableName As String = "ProceduresDb"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no such procedure.</summary>
        Public Function GetEntityObjects(ByVal Id As Integer) As CLS_ProceduresDbInfo
            Return SQLFunctions.FindFirst(Of CLS_ProceduresDbInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        ''' <summary>Nothing when there is no procedure with that Code.</summary>
        Public Function GetEntityObjects(ByVal Code As String) As CLS_ProceduresDbInfo
            Return SQLFunctions.FindFirst(Of CLS_ProceduresDbInfo)(TableName, "Code", Code, ConnectionString)
        End Function

        ''' <summary>Nothing when there is no procedure with that Name.</summary>
        Public Function GetEntityObjectsByName(ByVal Name As String) As CLS_ProceduresDbInfo
            Return SQLFunctions.FindFirst(Of CLS_ProceduresDbInfo)(TableName, "Name", Name, ConnectionString)
        End Function

        ''' <summary>Adds the procedure (Id 0) or rewrites it; returns its Id.</summary>
        Public Function Save(ByVal Procedure As CLS_ProceduresDbInfo) As Integer
            Try
                If Procedure.Id > 0 Then SQLFunctions.Update(TableName, Procedure, "Id", ConnectionString) Else SQLFunctions.Insert(TableName, Procedure, "Id", ConnectionString)
                Return Procedure.Id
            Catch ex As Exception
                Dim msg As String = String.Format("Error al guardar el procedimiento: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
