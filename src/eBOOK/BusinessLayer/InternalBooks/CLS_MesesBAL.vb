Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "Meses". The months of the year, with two helps over them.
    ''' </summary>
    Public Class CLS_MesesBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_BookName As String = "Meses"
        Public Const m_BookDescription As String = "Meses del Año"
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
            Return CLS_InternalBookRows.Fields({"Mes", "Mes", CLS_FIELD_TYPES.NUMERO, "0"},
                {"Nombre", "Nombre del Mes", CLS_FIELD_TYPES.TEXTO, "20"})
        End Function

        ''' <summary>Adds the months (number and name) the book lacks; returns how many were added.</summary>
        Public Function InsertaRegistrosDefault() As Integer
            Dim names As String() = {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}
            Return CLS_InternalBookRows.AddMissing(m_BookName, {"Mes", "Nombre"}, 1, names.Select(Function(n, i) New Object() {i + 1, n}))
        End Function

        ''' <summary>Help "Meses" over the book: the month number, then its name. Returns its Id.</summary>
        Public Function CreateOrUpdateHelperMonths() As Integer
            Return CLS_InternalBookRows.CreateOrUpdateHelp(m_BookName, "Meses", {"Mes", "Nombre"}, {"Mes", "Nombre del Mes"})
        End Function

        ''' <summary>Help "Meses2" over the book: the month name, then its number. Returns its Id.</summary>
        Public Function CreateOrUpdateHelperMonths2() As Integer
            Return CLS_InternalBookRows.CreateOrUpdateHelp(m_BookName, "Meses2", {"Nombre", "Mes"}, {"Nombre del Mes", "Mes"})
        End Function

    End Class

End Namespace
