Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A tab of an integration screen (table IntegradorPestanas): the rows of another book tied to
    ''' the screen's record through RelationFieldName.
    ''' </summary>
    Public Class CLS_IntegradorPestanasInfo

        ''' <summary>Campo: the tab's rows carry the record's key in a field; Child: they are its children.</summary>
        Public Enum eRelationType
            Campo
            Child
        End Enum

        Public Property Id As Integer
        Public Property IdConfiguracion As Integer
        Public Property BookId As Integer
        Public Property OrderIndex As Integer
        Public Property PageName As String
        Public Property PageDescription As String
        Public Property RelationFieldName As String
        Public Property RelationType As eRelationType
    End Class

End Namespace
