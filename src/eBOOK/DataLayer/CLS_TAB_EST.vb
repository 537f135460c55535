Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Reads the helps (table TAB_EST) that fields are bound to.
    ''' </summary>
    Public Class CLS_TAB_EST

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>An empty help when there is none with that Id.</summary>
        Public Function GetTab_Est(ByVal Id As Integer) As CLS_TabEstInfo
            Dim table As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM TAB_EST WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            Return If(SQLFunctions.ToEntities(Of CLS_TabEstInfo)(table).FirstOrDefault, New CLS_TabEstInfo)
        End Function

        ''' <summary>
        ''' The help (binding table) that the field of the book, found by name or by description,
        ''' is bound to; 0 when there is no such field or it is not bound.
        ''' </summary>
        Public Function GetBindingId(ByVal BookName As String, ByVal FieldName As String, ByVal FieldDescription As String) As Integer
            Dim value As Object = SqlHelper.ExecuteScalar("SELECT TOP 1 ISNULL(f.Tabla_Ayuda, 0) FROM DOC_GRL01 f INNER JOIN CONF_BLOQ b ON b.TemplateId = f.Cve_Doc " &
                "WHERE b.Name = @BookName AND b.Status <> @Deleted AND (f.Nombre = @FieldName OR f.Dato_Gen = @FieldDescription) ORDER BY f.Id_Dato01", ConnectionString,
                New SqlParameter("@BookName", BookName), New SqlParameter("@Deleted", CInt(CLS_BookInfo.eStatus.Deleted)),
                New SqlParameter("@FieldName", FieldName), New SqlParameter("@FieldDescription", FieldDescription))
            Return If(value Is Nothing OrElse IsDBNull(value), 0, CInt(value))
        End Function

    End Class

End Namespace
