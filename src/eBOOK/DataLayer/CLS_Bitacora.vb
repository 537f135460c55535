Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' The eBook transaction log (table eBookBitacora).
    ''' </summary>
    Public Class CLS_Bitacora

        ''' <summary>
        ''' Only Insert and Update use this constant; GetEntityObject names the table in its own
        ''' query text, so both must change together.
        ''' </summary>
        Private Const TableName As String = "eBookBitacora"

        ''' <summary>
        ''' This value is shared by every caller in the process; while it is Nothing, the getter
        ''' falls back to the global system connection string on each read, so setting it back to
        ''' Nothing restores that default.
        ''' </summary>
        Private Shared mConnectionString As String

        Public Shared Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no such entry.</summary>
        Public Shared Function GetEntityObject(ByVal Id As Integer) As CLS_Bitacora_Info
            Dim table As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM eBookBitacora WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            Return SQLFunctions.ToEntities(Of CLS_Bitacora_Info)(table).FirstOrDefault
        End Function

        ''' <summary>Returns the new entry's Id, which is also set on it.</summary>
        Public Shared Function Insert(ByVal Bitacora As CLS_Bitacora_Info) As Integer
            Return SQLFunctions.Insert(TableName, Bitacora, "Id", ConnectionString)
        End Function

        Public Shared Function Update(ByVal Bitacora As CLS_Bitacora_Info) As Integer
            ' The row is matched by the entry's Id, so the entry should carry the Id returned by
            ' Insert or read by GetEntityObject.
            Return SQLFunctions.Update(TableName, Bitacora, "Id", ConnectionString)
        End Function

    End Class

End Namespace
