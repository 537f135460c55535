Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>Alert configurations: each follows the process month of its section.</summary>
    Public Class CLS_AlertasConfigBAL

        Private dal As New CLS_AlertasConfigDAL

        ''' <summary>
        ''' Gives the configurations that Filter selects the process month and year held in the
        ''' program section's project variables MesProceso and AñoProceso; returns how many changed,
        ''' 0 when the section lacks either variable.
        ''' </summary>
        Public Function UpdateProcessMonth(ByVal Filter As String, ByVal ProgramName As String, ByVal SectionName As String) As Integer
            Dim variables As New CLS_ProjectVariableBAL
            Dim month = variables.GetProjectVariable(ProgramName, SectionName, "MesProceso")
            Dim year = variables.GetProjectVariable(ProgramName, SectionName, "AñoProceso")
            If month Is Nothing OrElse year Is Nothing Then Return 0
            Return dal.UpdateProcessMonth(Filter, CInt(month.NumeroValue), CInt(year.NumeroValue))
        End Function

    End Class

End Namespace
