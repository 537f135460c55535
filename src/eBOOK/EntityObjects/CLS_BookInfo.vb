Namespace eBook.EntityObjects

    ''' <summary>
    ''' A book (table CONF_BLOQ): its name, its template and the tables that hold its documents.
    ''' </summary>
    Public Class CLS_BookInfo

        ''' <summary>Deleted marks a book removed by DeleteLogic; lookups leave it out.</summary>
        Public Enum eStatus
            Active
            Closed
            Libro
            Deleted
        End Enum

        Public Property Id As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property TemplateId As Integer
        Public Property HeaderTableName As String
        Public Property DetailTableName As String
        Public Property Status As eStatus
        Public Property LastUser As String
        Public Property InitialFolio As Integer
        Public Property ActualFolio As Integer
        Public Property IsInternalBook As Boolean
        Public Property IsWorkSpace As Boolean
        Public Property IsForModule As Boolean
        Public Property ModuleName As String
        Public Property MandatoryProcess As String
        Public Property MandatoryParameters As String
    End Class

End Namespace
