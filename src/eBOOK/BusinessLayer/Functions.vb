Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Names the eBook business classes share.
    ''' </summary>
    Public Class Functions

        ''' <summary>Column that holds each field's name in the tables CLS_Book_Document.Binding returns.</summary>
        Public Const FLD_ALIASES_FIELDNAME As String = "NameofCol"

    End Class

End Namespace
