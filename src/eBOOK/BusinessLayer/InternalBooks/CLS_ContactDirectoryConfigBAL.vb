Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "ContactDirectoryConfig". Contact directory configurations: each directory's code,
    ''' name and description.
    ''' </summary>
    Public Class CLS_ContactDirectoryConfigBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' The same book name is used both to add the default row and to look it up in
        ''' GetOrInstallDefaultDirectory.
        ''' </summary>
        Public Const m_BookName As String = "ContactDirectoryConfig"
        Public Const m_BookDescription As String = "Configuración de Directorios de Contactos"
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

        ''' <summary>
        ''' Code is the field that GetOrInstallDefaultDirectory uses to find the system directory.
        ''' Name and Description are text only.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Return CLS_InternalBookRows.Fields({"Code", "Código de Directorio", CLS_FIELD_TYPES.TEXTO, "50"},
                {"Name", "Nombre del Directorio", CLS_FIELD_TYPES.TEXTO, "100"},
                {"Description", "Descripción del Directorio", CLS_FIELD_TYPES.TEXTO, "500"})
        End Function

        ''' <summary>Code of the system directory that GetOrInstallDefaultDirectory installs.</summary>
        Public Const m_DefaultDirectoryCode As String = "iDirectorioSistema"

        ''' <summary>Returns the Id of the system directory, adding it first when missing.</summary>
        Public Function GetOrInstallDefaultDirectory() As Integer
            ' The return value of AddMissing is discarded. This call exists only to make sure the
            ' row with m_DefaultDirectoryCode is present before the lookup below. Running it after
            ' GetId would let the first call miss a directory that is not yet installed.
            CLS_InternalBookRows.AddMissing(m_BookName, {"Code", "Name", "Description"}, 1,
                                            {New Object() {m_DefaultDirectoryCode, "Directorio Sistema", "Directorio de Contactos Predeterminado de Sistema"}})
            ' The Id is found by matching the Code column to m_DefaultDirectoryCode. The Name and
            ' Description values above therefore do not affect which row is returned.
            Return CLS_InternalBookRows.GetId(m_BookName, "Code", m_DefaultDirectoryCode)
        End Function

    End Class

End Namespace
