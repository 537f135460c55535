Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "Anios". The years the accounting books work with.
    ''' </summary>
    Public Class CLS_AniosBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        ''' <summary>
        ''' The same name is passed to CLS_InternalBookRows.AddMissing in InsertaRegistrosDefault,
        ''' so both places refer to one book.
        ''' </summary>
        Public Const m_BookName As String = "Anios"
        Public Const m_BookDescription As String = "Años"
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
        ''' The book has a single numeric column, Anio, which is also the only column
        ''' InsertaRegistrosDefault fills.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Return CLS_InternalBookRows.Fields({"Anio", "Año", CLS_FIELD_TYPES.NUMERO, "0"})
        End Function

        ''' <summary>First year the book holds.</summary>
        Public Const m_FirstYear As Integer = 2000

        ''' <summary>Adds the years from m_FirstYear to next year that the book lacks; returns how many were added.</summary>
        Public Function InsertaRegistrosDefault() As Integer
            ' The count is Now.Year + 2 - m_FirstYear. For example, in 2024 that gives 26 years,
            ' from 2000 through 2025, so the range ends at next year. Each year is wrapped in a
            ' one-element object array to match the single column {"Anio"}. The upper bound
            ' follows the clock, so a run in a later year reaches further.
            Return CLS_InternalBookRows.AddMissing(m_BookName, {"Anio"}, 1, Enumerable.Range(m_FirstYear, Now.Year + 2 - m_FirstYear).Select(Function(y) New Object() {y}))
        End Function

    End Class

End Namespace
