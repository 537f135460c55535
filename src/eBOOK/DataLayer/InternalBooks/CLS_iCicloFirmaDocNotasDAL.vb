Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Notes on the documents of a signature cycle: the rows of the header table of the book
    ''' iCicloFirmaDocNotas. A cancelled note keeps its row with STAT_REC 0.
    ''' </summary>
    Public Class CLS_iCicloFirmaDocNotasDAL

        Private Const BookName As String = "iCicloFirmaDocNotas"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function TableName() As String
            Return String.Format("[{0}]", New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName))
        End Function

        ''' <summary>Nothing when there is no such note.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_iCicloFirmaDocNotasInfo
            Return SQLFunctions.FindFirst(Of CLS_iCicloFirmaDocNotasInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        ''' <summary>The notes of the document in the cycle that are not cancelled, oldest first.</summary>
        Public Function GetNotasByIdDoc(ByVal IdCiclo As Integer, ByVal IdDocumento As Integer) As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT ID, idCiclo, IdDocOriginal, idGpoFirmante, idGpoUsuSolicitante, Usuario, FechaHora FROM {0} " &
                                                            "WHERE idCiclo = @IdCiclo AND IdDocOriginal = @IdDocumento AND ISNULL(STAT_REC, 1) <> 0 ORDER BY FechaHora, ID", TableName),
                                              ConnectionString, New SqlParameter("@IdCiclo", IdCiclo), New SqlParameter("@IdDocumento", IdDocumento))
        End Function

        Public Function Insert(ByVal Info As CLS_iCicloFirmaDocNotasInfo) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal Info As CLS_iCicloFirmaDocNotasInfo) As Integer
            Return SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function Delete(ByVal Id As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE ID = @Id", TableName), ConnectionString, New SqlParameter("@Id", Id))
        End Function

        ''' <summary>Marks the note cancelled (STAT_REC 0, with the date and the signed-in user); returns the rows changed.</summary>
        Public Function CancelarNota(ByVal Id As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET STAT_REC = 0, fe_libera = GETDATE(), ID_USUARIO_LIBERA = @Login WHERE ID = @Id", TableName), ConnectionString,
                                             New SqlParameter("@Login", If(PROCNASA.GLOBAL.gUsuario.Login, DBNull.Value)), New SqlParameter("@Id", Id))
        End Function

    End Class

End Namespace
