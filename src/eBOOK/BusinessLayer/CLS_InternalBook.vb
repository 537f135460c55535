' Empty abstract base that the book template classes inherit from.
Namespace eBook.BusinessLayer
Public MustInherit Class CLS_InternalBook

End Class
End Namespace
