Namespace eBook.EntityObjects

    ''' <summary>
    ''' A help (table TAB_EST): the master table a field looks its values up in, and the columns
    ''' and headers the help shows, and the filter (FilterId) applied to its rows.
    ''' </summary>
    Public Class CLS_TabEstInfo

        Public Enum eStatus
            Activo
        End Enum

        Public Property Id As Integer
        Public Property Description As String
        Public Property Code As String
        Public Property TableName As String
        Public Property Field1 As String
        Public Property Field2 As String
        Public Property Field3 As String
        Public Property Field4 As String
        Public Property Header1 As String
        Public Property Header2 As String
        Public Property Header3 As String
        Public Property Header4 As String
        Public Property FilterId As Integer
        Public Property Status As eStatus
    End Class

End Namespace
