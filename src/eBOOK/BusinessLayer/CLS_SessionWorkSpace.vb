' Wraps one data-layer workspace row in plain properties. Loading copies the row's columns into
' the properties and keeps the row. Save copies them back and inserts or updates the row depending
' on Id. The shared FindBy turns a filled-in instance into a search row and wraps each row
' returned. Each failure is written to the console and rethrown as a new Exception whose message
' joins a fixed prefix with the original message.
Imports LORVAVEX.PROCNASA

Namespace eBook.BusinessLayer
Public Class CLS_SessionWorkSpace
    ''' <summary>
    ''' The row loaded or saved by this instance; Save creates a new one when it is still Nothing,
    ''' as after the parameterless constructor.
    ''' </summary>
    Dim mWorkSpace As eBOOK.DataLayer.CLS_SessWorkSpace
    Public Sub New()

    End Sub
    Public Sub New(ByVal Id As Integer)
        MyBase.New()
        LoadFrom(New eBOOK.DataLayer.CLS_SessWorkSpace(Id))
    End Sub
    Public Sub New(ByVal Session As eBOOK.DataLayer.CLS_SessWorkSpace)
        MyBase.New()
        LoadFrom(Session)
    End Sub
    Public Property Id As Integer
    Public Property ReportId As Integer
    ''' <summary>
    ''' String properties start empty rather than Nothing, which FindBy relies on when it trims and
    ''' compares them.
    ''' </summary>
    Public Property UserInitials As String = String.Empty
    Public Property Chain As String = String.Empty
    Public Property SqlStatement As String = String.Empty
    Public Property ActualPrompts As String = String.Empty
    Public Property FilterSelection As String = String.Empty
    Public Property AditionalInfo1 As String = String.Empty
    Public Property AditionalInfo2 As String = String.Empty
    Public Property AditionalInfo3 As String = String.Empty
    ''' <summary>
    ''' Throws when Session is Nothing; otherwise the row becomes the one Save later writes back.
    ''' </summary>
    Private Sub LoadFrom(ByVal Session As eBOOK.DataLayer.CLS_SessWorkSpace)
        Try
            If Not Session Is Nothing Then
                mWorkSpace = Session
                With mWorkSpace
                    ActualPrompts = .Actual_Prompts
                    AditionalInfo1 = .Aditional_Info1
                    AditionalInfo2 = .Aditional_Info2
                    AditionalInfo3 = .Aditional_Info3
                    Chain = .Chain
                    FilterSelection = .Filter_Selection
                    Id = .Id
                    ReportId = .WsReport_Id
                    SqlStatement = .SqlStatement
                    UserInitials = .User_Ini
                End With
            Else
                ' This throw is caught just below, so a missing row also surfaces as the wrapped
                ' exception.
                Throw New Exception(ea.aox(1960378918))
            End If
        Catch ex As Exception
            Dim ewmessage As String
            ewmessage = ea.aox(1960378982) + ex.Message
            Console.WriteLine(ewmessage)
            Throw New Exception(ewmessage)
        End Try
    End Sub
    Public Function Save() As Integer
        Try
            If mWorkSpace Is Nothing Then mWorkSpace = New eBOOK.DataLayer.CLS_SessWorkSpace
            With mWorkSpace
                .Actual_Prompts = ActualPrompts
                .Aditional_Info1 = AditionalInfo1
                .Aditional_Info2 = AditionalInfo2
                .Aditional_Info3 = AditionalInfo3
                .Chain = Chain
                .Filter_Selection = FilterSelection
                .Id = Id
                .SqlStatement = SqlStatement
                .User_Ini = UserInitials
                .WsReport_Id = ReportId
                ' The branch tests the Id property: 0 means a new row to Insert, and any other
                ' value means an Update of that row; the result of the chosen call is returned.
                If Id = 0 Then
                    Return .Insert
                Else
                    Return .Update
                End If
            End With
        Catch ex As Exception
            Dim ewmessage As String
            ewmessage = ea.aox(1960394113) + ex.Message
            Console.WriteLine(ewmessage)
            Throw New Exception(ewmessage)
        End Try
    End Function
    ''' <summary>
    ''' Builds a search row holding only the fields that differ from a fresh instance, compared
    ''' trimmed and case-insensitively. For example, Chain = " abc " with everything else at its
    ''' default sets only Chain = "abc", while an all-blank UserInitials or an Id of 0 is left out
    ''' of the filter.
    ''' </summary>
    Public Shared Function FindBy(ByVal Session As CLS_SessionWorkSpace) As List(Of CLS_SessionWorkSpace)
        Try
            If Not Session Is Nothing Then
                Dim Comparer As New CLS_SessionWorkSpace
                Dim sessionRow As New eBOOK.DataLayer.CLS_SessWorkSpace
                With Session
                    If .ActualPrompts.Trim.ToUpper <> Comparer.ActualPrompts.Trim.ToUpper Then sessionRow.Actual_Prompts = .ActualPrompts.Trim
                    If .AditionalInfo1.Trim.ToUpper <> Comparer.AditionalInfo1.Trim.ToUpper Then sessionRow.Aditional_Info1 = .AditionalInfo1.Trim
                    If .AditionalInfo2.Trim.ToUpper <> Comparer.AditionalInfo2.Trim.ToUpper Then sessionRow.Aditional_Info2 = .AditionalInfo2.Trim
                    If .AditionalInfo3.Trim.ToUpper <> Comparer.AditionalInfo3.Trim.ToUpper Then sessionRow.Aditional_Info3 = .AditionalInfo3.Trim
                    If .Chain.Trim.ToUpper <> Comparer.Chain.Trim.ToUpper Then sessionRow.Chain = .Chain.Trim
                    If .FilterSelection.Trim.ToUpper <> Comparer.FilterSelection.Trim.ToUpper Then sessionRow.Filter_Selection = .FilterSelection.Trim
                    If .Id <> Comparer.Id Then sessionRow.Id = .Id
                    If .ReportId <> Comparer.ReportId Then sessionRow.WsReport_Id = .ReportId
                    If .SqlStatement.Trim.ToUpper <> Comparer.SqlStatement.Trim.ToUpper Then sessionRow.SqlStatement = .SqlStatement.Trim
                    If .UserInitials.Trim.ToUpper <> Comparer.UserInitials.Trim.ToUpper Then sessionRow.User_Ini = .UserInitials.Trim
                End With
                ' When the search yields Nothing or no rows, the function falls out of the If and
                ' returns Nothing, not an empty list.
                Dim sessions = eBOOK.DataLayer.CLS_SessWorkSpace.FindBy(sessionRow)
                If (sessions IsNot Nothing AndAlso sessions.Count > 0) Then
                    Dim workSpaces As New List(Of CLS_SessionWorkSpace)
                    ' The loop reuses sessionRow, and Nothing entries are skipped.
                    For Each sessionRow In sessions
                        If Not sessionRow Is Nothing Then workSpaces.Add(New CLS_SessionWorkSpace(sessionRow))
                    Next
                    Return workSpaces
                End If
            Else
                ' A Nothing argument is rejected here and rewrapped by the catch below.
                Throw New Exception(ea.aox(1960394159))
            End If
        Catch ex As Exception
            Dim ewmessage As String
            ewmessage = ea.aox(1960394222) + ex.Message
            Console.WriteLine(ewmessage)
            Throw New Exception(ewmessage)
        End Try
    End Function
End Class
End Namespace
