Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "TiposDeCuenta". Accounting account types.
    ''' </summary>
    Public Class CLS_TiposDeCuentaBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' AddMissing opens the book by this name; when no book has it, InsertaRegistrosDefault
        ''' adds nothing and returns 0.
        ''' </summary>
        Public Const m_BookName As String = "TiposDeCuenta"
        Public Const m_BookDescription As String = "Tipos de Cuenta Contable"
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
        ''' Clave is the mandatory first field at Y 5 with TabIndex 0, and Descripcion sits at Y 25
        ''' with TabIndex 5; both are 112 wide.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Return CLS_InternalBookRows.Fields({"Clave", "Clave", CLS_FIELD_TYPES.TEXTO, "10"},
                {"Descripcion", "Tipo de Cuenta", CLS_FIELD_TYPES.TEXTO, "100"})
        End Function

        ''' <summary>Adds the account types (the first digit of an account) the book lacks; returns how many were added.</summary>
        Public Function InsertaRegistrosDefault() As Integer
            ' The keys are the strings "1" to "5", and only Clave is compared, as trimmed text
            ' ignoring case; an empty book gets all five rows saved in a single book.Update and
            ' returns 5, while a book already holding "1" and "2" gets three rows and returns 3.
            Return CLS_InternalBookRows.AddMissing(m_BookName, {"Clave", "Descripcion"}, 1,
                                                   {New Object() {"1", "ACTIVO"}, New Object() {"2", "PASIVO"}, New Object() {"3", "CAPITAL"},
                                                    New Object() {"4", "INGRESOS"}, New Object() {"5", "EGRESOS"}})
        End Function

    End Class

End Namespace
