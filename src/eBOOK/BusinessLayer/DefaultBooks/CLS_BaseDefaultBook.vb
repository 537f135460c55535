Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer.DefaultBooks

    ''' <summary>
    ''' A book the library brings by default (clients, suppliers…): its name and the helps its
    ''' fields are bound to.
    ''' </summary>
    Public MustInherit Class CLS_BaseDefaultBook

        Public MustOverride ReadOnly Property Book_Name As String

        ''' <summary>Binds the book's fields to the helps they need.</summary>
        Public MustOverride Sub VerifyHelpinFields()

        ''' <summary>
        ''' The help described as Description, over the header table of the book BookName (its
        ''' rows filtered by "BookId = n"); created with the given fields and headers when there
        ''' is none. 0 when the book does not exist.
        ''' </summary>
        Friend Shared Function GetOrCreateBookHelp(ByVal BookName As String, ByVal Description As String, ByVal Field1 As String, ByVal Header1 As String,
                                                   Optional ByVal Field2 As String = Nothing, Optional ByVal Header2 As String = Nothing) As Integer
            Dim book As CLS_BookInfo = New CLS_Book().GetBook(BookName)
            If book Is Nothing OrElse book.Id <= 0 Then Return 0
            Dim helps As New CLS_HELP
            Dim help As New CLS_TabEstInfo With {.Description = Description}
            Dim found As List(Of CLS_TabEstInfo) = helps.FindBy(help)
            If found.Count > 0 Then Return found(0).Id
            help.Field1 = Field1
            help.Header1 = Header1
            help.Field2 = Field2
            help.Header2 = Header2
            help.Code = String.Format("BookId = {0}", book.Id)
            help.TableName = book.HeaderTableName
            Return helps.Save(help)
        End Function

    End Class

End Namespace
