Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Where a book's virtual transfer reads its data (table CONF_TRANSFVIRTUAL): an external
    ''' database (server, credentials, table or stored procedure, key columns) or a file and sheet.
    ''' UKeyCol lists the key columns separated by commas.
    ''' </summary>
    Public Class CLS_Conf_TransfVirtual
        Public Property UId As Integer
        Public Property UseFile As Integer
        Public Property UCve_bloq As Integer
        Public Property UServidor As String
        Public Property UUsuario As String
        Public Property UPassword As String
        Public Property UDatabase As String
        Public Property UTableSchema As String
        Public Property UTable As String
        Public Property UKeyCol As String
        Public Property UTabEquiv As String
        Public Property UStoredProcedure As String
        Public Property UAvanceAct As Integer
        Public Property FileName As String
        Public Property WorkSheet As String
        Public Property Protocolo As String
        Public Property Puerto As Integer
        Public Property Service_Name As String
        Public Property ProveedorBD As Integer

        Public ReadOnly Property KeyColNames As String()
            Get
                If String.IsNullOrEmpty(UKeyCol) Then Return New String() {}
                Return UKeyCol.Split(","c).Select(Function(name) name.Trim).ToArray
            End Get
        End Property

        ''' <summary>The settings of the book; a new (empty) object when it has none.</summary>
        Public Shared Function getObjectFromBookId(bookId As Integer) As CLS_Conf_TransfVirtual
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM CONF_TRANSFVIRTUAL WHERE UCve_bloq = @UCve_bloq", PROCNASA.GLOBAL.CONFIG.SystemConnectionString,
                New SqlParameter("@UCve_bloq", bookId))
            Return If(SQLFunctions.ToEntities(Of CLS_Conf_TransfVirtual)(table).FirstOrDefault, New CLS_Conf_TransfVirtual)
        End Function

    End Class

End Namespace
