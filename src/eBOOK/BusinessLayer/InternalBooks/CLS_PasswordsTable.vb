Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "PasswordsTable". Password tables: the passwords a password field (CLS_Template_Fields.PasswordTable) accepts, by table number.
    ''' </summary>
    Public Class CLS_PasswordsTable
        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_BookName As String = "PasswordsTable"
        Public Const m_BookDescription As String = "Tablas de Contraseñas"
        Public Const m_Version As String = "1.0"

        Public ReadOnly Property BookName As String Implements IInternalBook.BookName
            Get
                Return m_BookName
            End Get
        End Property

        Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
            Get
                Return m_BookDescription
            End Get
        End Property

        Public ReadOnly Property Version As String Implements IInternalBook.Version
            Get
                Return m_Version
            End Get
        End Property

        Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return True
            End Get
        End Property

        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Return CLS_InternalBookRows.Fields({"Tabla", "Tabla de Contraseñas", CLS_FIELD_TYPES.NUMERO, "0"},
                {"Clave", "Contraseña", CLS_FIELD_TYPES.TEXTO, "50"},
                {"Descripcion", "Descripción", CLS_FIELD_TYPES.TEXTO, "250"})
        End Function

        ''' <summary>
        ''' Brings into the book each password of the password table TAB_PASS (its table number,
        ''' password and description) that the book does not hold yet; returns how many were added.
        ''' </summary>
        Public Function UpdateFromTabPass() As Integer
            Try
                Dim tabPass As DataTable = SqlHelper.ExecuteDatatable("SELECT Tabla, Clave, Descripcion FROM TAB_PASS ORDER BY Tabla, Clave", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Return CLS_InternalBookRows.AddMissing(m_BookName, {"Tabla", "Clave", "Descripcion"}, 2, tabPass.Rows.Cast(Of DataRow).Select(Function(r) r.ItemArray))
            Catch ex As Exception
                Dim msg As String = String.Format("No se pudo actualizar la Tabla de Contraseñas: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
