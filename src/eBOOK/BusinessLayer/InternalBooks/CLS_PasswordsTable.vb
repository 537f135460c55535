Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "PasswordsTable": the users of the password table (the users the user
    ''' administration keeps), by initials, with the helps that let a field or a report question
    ''' pick a user.
    ''' </summary>
    Public Class CLS_PasswordsTable
        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_BookName As String = "PasswordsTable"
        Public Const m_BookDescription As String = "Tabla de Contraseñas"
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
            Return CLS_InternalBookRows.Fields({"Initials", "Iniciales", CLS_FIELD_TYPES.TEXTO, "10"},
                {"Name", "Nombre", CLS_FIELD_TYPES.TEXTO, "100"},
                {"Login", "Usuario", CLS_FIELD_TYPES.TEXTO, "50"},
                {"Email", "Correo", CLS_FIELD_TYPES.TEXTO, "100"})
        End Function

        ''' <summary>
        ''' Brings into the book each user of the password table whose initials the book does not
        ''' hold yet; returns how many were added.
        ''' </summary>
        Public Function UpdateFromTabPass() As Integer
            Try
                Return CLS_InternalBookRows.AddMissing(m_BookName, {"Initials", "Name", "Login", "Email"}, 1,
                                                       New CLS_User().FindBy(New CLS_UserInfo).Select(Function(u) New Object() {u.Initials, u.Name, u.Login, u.Email}))
            Catch ex As Exception
                Dim msg As String = String.Format("No se pudo actualizar la Tabla de Contraseñas: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>Help "Usuarios por Iniciales": the initials, then the name. Returns its Id.</summary>
        Public Function GetOrCreateHelpByInitials() As Integer
            Return CLS_InternalBookRows.CreateOrUpdateHelp(m_BookName, "Usuarios por Iniciales", {"Initials", "Name"}, {"Iniciales", "Nombre"})
        End Function

        ''' <summary>Help "Usuarios por Nombre": the name, then the initials. Returns its Id.</summary>
        Public Function GetOrCreateHelpByName() As Integer
            Return CLS_InternalBookRows.CreateOrUpdateHelp(m_BookName, "Usuarios por Nombre", {"Name", "Initials"}, {"Nombre", "Iniciales"})
        End Function

    End Class

End Namespace
