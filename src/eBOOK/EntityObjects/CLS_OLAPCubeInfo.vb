Namespace eBook.EntityObjects

    ''' <summary>An OLAP cube (table OLAPCube) and the report it takes its rows from.</summary>
    Public Class CLS_OLAPCubeInfo
        Public Property Id As Integer
        Public Property Name As String
        Public Property ReportSourceId As Integer
    End Class

End Namespace
