Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Scanned files of the documents of a signature cycle: the rows of the header table of the
    ''' book iDigitalizador_Doctos. A file marked deleted keeps its row with STAT_REC 0.
    ''' </summary>
    Public Class CLS_iDigitalizador_DoctosDAL

        Private Const BookName As String = "iDigitalizador_Doctos"
        Private Const ListColumns As String = "ID, Folio, IdCiclo, DocumentosId, Nombre_del_documento, idGpoFirmante, idDocOriginal, USUARIO, FECHAHORA"
        Private Const DocumentColumn As String = "CONVERT(varbinary(max), DOCUMENTO)"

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

        ''' <summary>Nothing when there is no such file.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_iDigitalizador_DoctosInfo
            Return SQLFunctions.FindFirst(Of CLS_iDigitalizador_DoctosInfo)(TableName, "Id", Id, ConnectionString, String.Format("{0}, {1} AS DOCUMENTO", ListColumns, DocumentColumn))
        End Function

        ''' <summary>The files (without their contents) of the document in the cycle for the signer group, not marked deleted.</summary>
        Public Function GetDigitalDocumentsByDocId(ByVal CicloId As Integer, ByVal DocId As Integer, ByVal GrupoFirmanteId As Integer) As DataTable
            Return List("IdCiclo", CicloId, DocId, GrupoFirmanteId)
        End Function

        ''' <summary>The same for a document of a book (DocumentosId) outside a cycle.</summary>
        Public Function GetDigitalDocuments69ByDocId(ByVal BookId As Integer, ByVal DocId As Integer, ByVal GrupoFirmanteId As Integer) As DataTable
            Return List("DocumentosId", BookId, DocId, GrupoFirmanteId)
        End Function

        Private Function List(ByVal OwnerColumn As String, ByVal OwnerId As Integer, ByVal DocId As Integer, ByVal GrupoFirmanteId As Integer) As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM {1} WHERE [{2}] = @OwnerId AND idDocOriginal = @DocId AND idGpoFirmante = @GrupoFirmanteId AND ISNULL(STAT_REC, 1) <> 0 ORDER BY ID",
                                                            ListColumns, TableName, OwnerColumn), ConnectionString,
                                              New SqlParameter("@OwnerId", OwnerId), New SqlParameter("@DocId", DocId), New SqlParameter("@GrupoFirmanteId", GrupoFirmanteId))
        End Function

        Public Function Insert(ByVal Info As CLS_iDigitalizador_DoctosInfo) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal Info As CLS_iDigitalizador_DoctosInfo) As Integer
            Return SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
        End Function

        ''' <summary>Removes the file when it belongs to the cycle and the signer group; returns the rows removed.</summary>
        Public Function Delete(ByVal Id As Integer, ByVal CicloId As Integer, ByVal GrupoFirmanteId As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE ID = @Id AND IdCiclo = @CicloId AND idGpoFirmante = @GrupoFirmanteId", TableName), ConnectionString,
                                             New SqlParameter("@Id", Id), New SqlParameter("@CicloId", CicloId), New SqlParameter("@GrupoFirmanteId", GrupoFirmanteId))
        End Function

        ''' <summary>Removes every file of the document; returns the rows removed.</summary>
        Public Function DeleteByNumDoc(ByVal Id As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE idDocOriginal = @Id", TableName), ConnectionString, New SqlParameter("@Id", Id))
        End Function

        ''' <summary>Marks every file of the document deleted; returns the rows marked.</summary>
        Public Function DeletedIndicatorByNumDoc(ByVal Id As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET STAT_REC = 0, fe_libera = GETDATE() WHERE idDocOriginal = @Id", TableName), ConnectionString, New SqlParameter("@Id", Id))
        End Function

        ''' <summary>The contents of the file with that folio; Nothing when there is none.</summary>
        Public Function GetDocumentFileFromDb(ByVal Folio As Integer) As Byte()
            Dim value As Object = SqlHelper.ExecuteScalar(String.Format("SELECT {0} FROM {1} WHERE Folio = @Folio", DocumentColumn, TableName), ConnectionString, New SqlParameter("@Folio", Folio))
            Return If(value Is Nothing OrElse IsDBNull(value), Nothing, CType(value, Byte()))
        End Function

        ''' <summary>True when the files of the cycle's signer group carry the delete rule Public.</summary>
        Public Function GetDeleteRule(ByVal CicloId As Integer, ByVal GrupoFirmanteId As Integer) As Boolean
            Dim value As Object = SqlHelper.ExecuteScalar(String.Format("SELECT TOP 1 DeleteRule FROM {0} WHERE IdCiclo = @CicloId AND idGpoFirmante = @GrupoFirmanteId ORDER BY ID", TableName), ConnectionString,
                                                          New SqlParameter("@CicloId", CicloId), New SqlParameter("@GrupoFirmanteId", GrupoFirmanteId))
            Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso CStr(value).Trim = "Public"
        End Function

    End Class

End Namespace
