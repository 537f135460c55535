' Stand-in for the vendor framework's list of permission items of a page (LORVAVEX.PROCNASA.Classes.CLS_ITEM_PERMITS).
Namespace Classes

    Public Class CLS_ITEM_PERMITS

        ''' <summary>One control of a page that a permission can grant.</summary>
        Public Class CLS_ITEM_INFO
            Public Property PageName As String
            Public Property Type As String
            Public Property Code As String
            Public Property Description As String
        End Class

        Public Property Items As List(Of CLS_ITEM_INFO)

    End Class

End Namespace
