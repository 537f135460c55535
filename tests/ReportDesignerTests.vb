''' <summary>
''' Checks that the report class exposes its embedded resource name and that its named section
''' properties are the same objects as the report definition's sections at positions 0 and 22. It
''' also checks that values set through its three parameter properties show up, in that order, among
''' the data definition's parameter fields.
''' </summary>
Public Class ReportDesignerTests

    <Fact>
    Public Sub LedgerReportReachesItsSectionsAndSetsItsThreeParameters()
        Dim report As New RPT_Sinf_AuxiliarDeCuentasAnio07
        Assert.Equal("Class.Reports.RPT_Sinf_AuxiliarDeCuentasAnio07.rpt", report.FullResourceName)
        Assert.Same(report.ReportHeaderSection1, report.ReportDefinition.Sections(0))
        Assert.NotSame(report.DetailSection1, report.PageFooterSection1)
        Assert.Same(report.PageFooterSection1, report.ReportDefinition.Sections(22))
        report.Parameter_ANIO.Value = 2007
        report.Parameter_CUENTA.Value = "1101"
        report.Parameter_NIVEL.Value = 3
        Assert.Equal({2007, "1101", 3}, {report.DataDefinition.ParameterFields(0).Value, report.DataDefinition.ParameterFields(1).Value, report.DataDefinition.ParameterFields(2).Value})
    End Sub

End Class
