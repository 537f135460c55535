Namespace eBook.EntityObjects

    ''' <summary>
    ''' A report (table CONF_REPORTES): its statement and, for a workspace report, the book whose
    ''' header table holds the statement's rows.
    ''' </summary>
    Public Class CLS_ReportInfo

        Public Enum eReportType
            Standard
            WorkSpace
        End Enum

        Public Property Id As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property SQLStatement As String
        Public Property ReportType As eReportType
        Public Property BookWorkSpaceId As Integer
    End Class

End Namespace
