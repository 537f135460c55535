Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "AYUDA DE BUSQUEDA". Search keys of the advanced searches. Its name has blanks, so
    ''' its tables take the engine's names (HEADER and DETAIL with its Id).
    ''' </summary>
    Public Class CLS_ClaveBusquedaBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_BookName As String = "AYUDA DE BUSQUEDA"
        Public Const m_BookDescription As String = "Claves de Búsqueda"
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
                Return False
            End Get
        End Property

        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Return CLS_InternalBookRows.Fields({"Clave", "Clave de Búsqueda", CLS_FIELD_TYPES.TEXTO, "50"},
                {"Descripcion", "Descripción", CLS_FIELD_TYPES.TEXTO, "250"})
        End Function

        ''' <summary>Adds the default search keys the book lacks; returns how many were added.</summary>
        Public Function InsertaRegistrosDefault() As Integer
            Return CLS_InternalBookRows.AddMissing(m_BookName, {"Clave", "Descripcion"}, 1,
                                                   {New Object() {"CODIGO", "Búsqueda por Código"}, New Object() {"NOMBRE", "Búsqueda por Nombre"},
                                                    New Object() {"DESCRIPCION", "Búsqueda por Descripción"}})
        End Function

    End Class

End Namespace
