Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' The relation of each saved document (table IDRELACIONAL): its book, its number and the key
    ''' of its header row; and whether other books refer to a document through a help.
    ''' </summary>
    Public Class CLS_IDRELACIONAL

        ''' <summary>Records the document once; a second call for the same document adds nothing.</summary>
        Public Shared Function Save(ByVal BookId As Integer, ByVal DocumentNumber As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery("INSERT INTO IDRELACIONAL (cve_libro, nu_doc_enc) SELECT @BookId, @Number WHERE NOT EXISTS (SELECT 1 FROM IDRELACIONAL WHERE cve_libro = @BookId AND nu_doc_enc = @Number)",
                                             PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@BookId", BookId), New SqlParameter("@Number", DocumentNumber))
        End Function

        Public Shared Function Update(ByVal BookId As Integer, ByVal DocumentNumber As Integer, ByVal HeaderId As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery("UPDATE IDRELACIONAL SET cve_doc = @HeaderId WHERE cve_libro = @BookId AND nu_doc_enc = @Number", PROCNASA.GLOBAL.CONFIG.SystemConnectionString,
                                             New SqlParameter("@HeaderId", HeaderId), New SqlParameter("@BookId", BookId), New SqlParameter("@Number", DocumentNumber))
        End Function

        ''' <summary>
        ''' True when a live document of some book holds this document's key in a field whose help
        ''' looks values up in HeaderTableName. The key is the help's first column (Field1) of the
        ''' document's header row, or the document number itself when that column is nu_doc_enc.
        ''' </summary>
        Public Shared Function DocumentisUsedinHelp(ByVal HeaderTableName As String, ByVal DocumentNumber As Integer) As Boolean
            Dim connection As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            For Each help As CLS_TabEstInfo In SQLFunctions.FindBy("TAB_EST", New CLS_TabEstInfo With {.TableName = HeaderTableName}, connection)
                Dim key As Object = DocumentNumber
                If String.Compare(help.Field1, eBOOKFields.nu_doc_enc, True) <> 0 Then
                    key = SqlHelper.ExecuteScalar(String.Format("SELECT [{0}] FROM [{1}] WHERE nu_doc_enc = @Number", help.Field1, HeaderTableName), connection, New SqlParameter("@Number", DocumentNumber))
                End If
                For Each field As CLS_DOC_GRL01 In CLS_DOC_GRL01.FindBy(New CLS_DOC_GRL01 With {.Id_Ayuda = help.Id}, connection)
                    For Each book As CLS_BookInfo In SQLFunctions.FindBy("CONF_BLOQ", New CLS_BookInfo With {.TemplateId = field.Cve_Doc}, connection).Where(Function(b) b.Status <> CLS_BookInfo.eStatus.Deleted)
                        Dim table As String = If(field.Tipo_Sec = "D", book.DetailTableName, book.HeaderTableName)
                        If CInt(SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM [{0}] WHERE [{1}] = @Key AND nu_doc_enc > 0", table, field.Nombre), connection, New SqlParameter("@Key", key))) > 0 Then Return True
                    Next
                Next
            Next
            Return False
        End Function

    End Class

End Namespace
