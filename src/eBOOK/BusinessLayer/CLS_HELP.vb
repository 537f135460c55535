Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Helps: the master tables whose rows a field offers, and the columns they show.
    ''' </summary>
    Public Class CLS_HELP

        Private ReadOnly mHelps As New DataLayer.CLS_HELP

        Public Property ConnectionString As String
            Get
                Return mHelps.ConnectionString
            End Get
            Set(value As String)
                mHelps.ConnectionString = value
            End Set
        End Property

        Public Function FindBy(ByVal Filter As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
            Return mHelps.FindBy(Filter)
        End Function

        ''' <summary>Adds the help when its Id is 0, else rewrites it; returns its Id.</summary>
        Public Function Save(ByVal Help As CLS_TabEstInfo) As Integer
            If Help.Id > 0 Then mHelps.Update(Help) Else mHelps.Insert(Help)
            Return Help.Id
        End Function

        ''' <summary>An empty help when there is none with that Id.</summary>
        Public Function GetHelp(ByVal HelpId As Integer) As CLS_TabEstInfo
            Return New DataLayer.CLS_TAB_EST With {.ConnectionString = ConnectionString}.GetTab_Est(HelpId)
        End Function

        ''' <summary>Id of the first help with this description; 0 when there is none.</summary>
        Public Function GetHelpId(ByVal Description As String) As Integer
            If String.IsNullOrEmpty(Description) Then Return 0
            Dim help As CLS_TabEstInfo = FindBy(New CLS_TabEstInfo With {.Description = Description}).FirstOrDefault
            Return If(help Is Nothing, 0, help.Id)
        End Function

    End Class

End Namespace
