Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' The names of a sub-set's sources, the way back from GetSourceId_BySourceTypeSourceName; like
    ''' it, they are read through the global System connection.
    ''' </summary>
    Partial Public Class CLS_SubSet

        ''' <summary>The book's name, the report's name or the view's description; Nothing when there is none.</summary>
        Public Function GetSourceName(ByVal SourceType As CLS_SubsetInfo.eSubSetSourceType, ByVal SourceId As Integer) As String
            Select Case SourceType
                Case CLS_SubsetInfo.eSubSetSourceType.Book
                    Return New BusinessLayer.CLS_Book().GetBookName(SourceId)
                Case CLS_SubsetInfo.eSubSetSourceType.Report
                    Dim report = New BusinessLayer.CLS_ReportBAL().GetReport(SourceId)
                    Return If(report Is Nothing, Nothing, report.Name)
                Case CLS_SubsetInfo.eSubSetSourceType.View
                    Return New BusinessLayer.CLS_View(SourceId).Description
            End Select
            Return Nothing
        End Function

        Public Function GetSourceNameDetail(ByVal SourceTypeDetail As CLS_SubsetInfo.eSubSetSourceType, ByVal SourceIdDetail As Integer) As String
            Return GetSourceName(SourceTypeDetail, SourceIdDetail)
        End Function

        Public Function GetSourceIdDetail(ByVal SourceTypeDetail As CLS_SubsetInfo.eSubSetSourceType, ByVal SourceNameDetail As String) As Integer
            Return GetSourceId_BySourceTypeSourceName(SourceTypeDetail, SourceNameDetail)
        End Function

    End Class

End Namespace
