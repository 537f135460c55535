Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Internal book "AyudaTablerosCrystal". Help of the Crystal report dashboards: the reports the
    ''' library carries.
    ''' </summary>
    Public Class CLS_AyudaTablerosCrystalBAL
        Inherits CLS_InternalBook
        Implements IInternalBook

        Public Const m_BookName As String = "AyudaTablerosCrystal"
        Public Const m_BookDescription As String = "Ayuda de Tableros Crystal"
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
        ''' Reporte holds the report's type name and Recurso holds its resource name. Both come from
        ''' an instance of the report class in InsertaRegistrosDefault.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Return CLS_InternalBookRows.Fields({"Reporte", "Reporte", CLS_FIELD_TYPES.TEXTO, "100"},
                {"Descripcion", "Descripción", CLS_FIELD_TYPES.TEXTO, "250"},
                {"Recurso", "Recurso del Reporte", CLS_FIELD_TYPES.TEXTO, "250"})
        End Function

        ''' <summary>Adds the Crystal reports of the library the book lacks; returns how many were added.</summary>
        Public Function InsertaRegistrosDefault() As Integer
            ' The report object is created only to read its type name and its ResourceName. If the
            ' class is renamed, the Reporte value written here changes with it.
            Dim auxiliar As New RPT_Sinf_AuxiliarDeCuentasAnio07
            ' Exactly one row is offered. Its values follow the column array in order: the type
            ' name, the fixed description, then the resource name. Adding another report means
            ' adding another object array here in the same order.
            Return CLS_InternalBookRows.AddMissing(m_BookName, {"Reporte", "Descripcion", "Recurso"}, 1,
                                                   {New Object() {auxiliar.GetType.Name, "Auxiliar de Cuentas por Año", auxiliar.ResourceName}})
        End Function

    End Class

End Namespace
