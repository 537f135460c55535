Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Reports: their statement, their questions and, for a workspace report, its book. A deleted
    ''' report is left out of every lookup.
    ''' </summary>
    Public Class CLS_ReportBAL

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function Find(ByVal Filter As CLS_CONF_REPORTES) As CLS_ReportInfo
            Dim row As CLS_CONF_REPORTES = CLS_CONF_REPORTES.FindBy(Filter, ConnectionString).FirstOrDefault(Function(r) r.Estatus <> CLS_CONF_REPORTES.Deleted AndAlso (r.Id = Filter.Id OrElse String.Equals(r.Nombre, Filter.Nombre, StringComparison.OrdinalIgnoreCase)))
            If row Is Nothing Then Return Nothing
            Return New CLS_ReportInfo With {.Id = row.Id, .Name = row.Nombre, .Description = row.Descripcion, .SQLStatement = row.SentenciaSql,
                                            .ReportType = CType(row.Tipo, CLS_ReportInfo.eReportType), .BookWorkSpaceId = row.Tablero}
        End Function

        ''' <summary>Nothing when there is no such report.</summary>
        Public Function GetReport(ByVal ReportId As Integer) As CLS_ReportInfo
            Return Find(New CLS_CONF_REPORTES With {.Id = ReportId})
        End Function

        ''' <summary>Nothing when there is no report with that name.</summary>
        Public Function GetReport(ByVal Name As String) As CLS_ReportInfo
            Return Find(New CLS_CONF_REPORTES With {.Nombre = Name})
        End Function

        ''' <summary>0 when there is no report with that name.</summary>
        Public Function GetId(ByVal Name As String) As Integer
            Dim report As CLS_ReportInfo = GetReport(Name)
            Return If(report Is Nothing, 0, report.Id)
        End Function

        ''' <summary>The report's questions (its variables) in their order.</summary>
        Public Function GetReportVariables(ByVal ReportId As Integer) As List(Of CLS_ReportQuestionInfo)
            Return CLS_CONF_REPORTES.GetQuestions(ReportId, ConnectionString)
        End Function

        ''' <summary>
        ''' Adds the report (Id 0) or rewrites it, then replaces its questions with Questions (kept
        ''' as they are when Questions is Nothing). Returns the report's Id.
        ''' </summary>
        Public Function Save(ByVal Report As CLS_ReportInfo, ByVal Questions As List(Of CLS_ReportQuestionInfo)) As Integer
            Try
                Dim row As New CLS_CONF_REPORTES With {.Id = Report.Id, .Nombre = Report.Name, .Descripcion = Report.Description, .SentenciaSql = Report.SQLStatement,
                                                       .Tipo = Report.ReportType, .Tablero = Report.BookWorkSpaceId}
                If Report.Id > 0 Then row.Update(ConnectionString) Else Report.Id = row.Insert(ConnectionString)
                If Questions IsNot Nothing Then CLS_CONF_REPORTES.SaveQuestions(Report.Id, Questions, ConnectionString)
                Return Report.Id
            Catch ex As Exception
                Dim msg As String = String.Format("Error al guardar el reporte: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>Saves the report with its questions under NewReportName; returns the saved report's Id.</summary>
        Public Function CopyReport(ByVal Report As CLS_ReportInfo, ByVal Questions As List(Of CLS_ReportQuestionInfo), ByVal NewReportName As String) As Integer
            Report.Name = NewReportName
            Return Save(Report, Questions)
        End Function

        ''' <summary>Marks the report deleted: no lookup finds it any more.</summary>
        Public Function DeleteLogic(ByVal ReportId As Integer) As Integer
            Dim row As CLS_CONF_REPORTES = CLS_CONF_REPORTES.FindBy(New CLS_CONF_REPORTES With {.Id = ReportId}, ConnectionString).FirstOrDefault(Function(r) r.Id = ReportId)
            If row Is Nothing Then Return 0
            row.Estatus = CLS_CONF_REPORTES.Deleted
            Return row.Update(ConnectionString)
        End Function

    End Class

End Namespace
