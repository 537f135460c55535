Namespace eBook.DataLayer

    ''' <summary>
    ''' What every book table carries besides its template's fields.
    ''' </summary>
    Public Module eBookSystemInfo

        ''' <summary>
        ''' System columns of a book's header and detail tables. ID is each row's own key; a detail
        ''' row points to its header through cve_doc and shares its document number nu_doc_enc.
        ''' </summary>
        Public Class eBOOKFields
            Public Const ID As String = "ID"
            Public Const cve_doc As String = "cve_doc"
            Public Const nu_doc_enc As String = "nu_doc_enc"
            Public Const cve_libro As String = "cve_libro"
            Public Const estado As String = "estado"
            Public Const status As String = "status"
            Public Const STAT_REC As String = "STAT_REC"
            Public Const NU_TEMPLATE As String = "NU_TEMPLATE"
            Public Const FE_REGISTER As String = "FE_REGISTER"
            Public Const FC_USER_REGISTER As String = "FC_USER_REGISTER"
            Public Const FE_LAST_MODIFIED As String = "FE_LAST_MODIFIED"
            Public Const FC_USER_LAST_MODIFIED As String = "FC_USER_LAST_MODIFIED"
            Public Const fe_libera As String = "fe_libera"
            Public Const ID_USUARIO_LIBERA As String = "ID_USUARIO_LIBERA"

            ''' <summary>Each system column with its SQL type, in table order.</summary>
            Friend Shared ReadOnly Columns As String(,) = {
                {ID, "int IDENTITY(1,1) NOT NULL PRIMARY KEY"}, {cve_doc, "int NULL"}, {nu_doc_enc, "int NULL"},
                {cve_libro, "int NULL"}, {estado, "int NULL"}, {status, "int NULL"}, {STAT_REC, "int NULL"},
                {NU_TEMPLATE, "int NULL"}, {FE_REGISTER, "datetime NULL"}, {FC_USER_REGISTER, "nvarchar(50) NULL"},
                {FE_LAST_MODIFIED, "datetime NULL"}, {FC_USER_LAST_MODIFIED, "nvarchar(50) NULL"},
                {fe_libera, "datetime NULL"}, {ID_USUARIO_LIBERA, "nvarchar(50) NULL"}}
        End Class

    End Module

End Namespace
