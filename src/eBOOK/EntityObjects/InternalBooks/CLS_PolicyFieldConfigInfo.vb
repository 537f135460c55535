Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>
    ''' A linked field of a policy configuration (table PolicyFieldConfig): a field of the
    ''' configuration's book and the role it plays.
    ''' </summary>
    Public Class CLS_PolicyFieldConfigInfo
        Public Property Id As Integer
        Public Property ConfigurationId As Integer
        Public Property Campo As String
        Public Property IsGroup As Boolean
        Public Property IsCharge As Boolean
        Public Property IsCredit As Boolean
        Public Property IsIdCaptura As Boolean
    End Class

End Namespace
