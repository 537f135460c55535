' Wraps one note handled by the data-layer CLS_NOTAS object, keyed by a table name and a document
' number. The two-argument constructor loads an existing note through InitNote; the properties can
' then be changed and Save writes back. Save updates the held record when it has a usable key,
' otherwise inserts a new one from TableName and Num_Doc. Errors are written to the console
' instead of thrown.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Namespace eBook.BusinessLayer
Public Class CLS_Notes
#Region " Constructors "
    ''' <summary>
    ''' Leaves oNote Nothing, so a later Save can only insert, using TableName and Num_Doc set by
    ''' the caller.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal TableName As String, ByVal Num_Doc As Integer)
        InitNote(TableName, Num_Doc)
    End Sub
#End Region
#Region " Private Members "
    Private oNote As DataLayer.CLS_NOTAS
#End Region

#Region " Exposed Properties "
    Private _TableName As String = String.Empty
    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal value As String)
            _TableName = value
        End Set
    End Property

    Private _Num_Doc As Integer
    Public Property Num_Doc() As Integer
        Get
            Return _Num_Doc
        End Get
        Set(ByVal value As Integer)
            _Num_Doc = value
        End Set
    End Property

    Private _Note As String = String.Empty
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            _Note = value
        End Set
    End Property
#End Region
    Private Sub InitNote(ByVal TableName As String, ByVal Num_Doc As Integer)
        Try

            ' A null, blank or non-positive key skips the lookup entirely, leaving the properties
            ' at their defaults.
            If TableName IsNot Nothing AndAlso TableName.Trim <> String.Empty AndAlso Num_Doc > 0 Then
                oNote = New CLS_NOTAS(TableName, Num_Doc)
                ' Only a positive Id copies the stored values; otherwise TableName, Num_Doc and
                ' Note keep their defaults, though oNote is still held for Save to examine.
                If oNote.Id > 0 Then
                    _TableName = oNote.TabName
                    _Num_Doc = oNote.Num_Doc
                    _Note = oNote.Nota
                End If
            End If
        Catch ex As System.Exception
            Console.WriteLine("CLS_Notes.InitNote -> " & ex.TargetSite.Name & " " & " Error: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' returns the result of the update or insert of the note
    ''' returns 0 if an exception was thrown or the values are invalid
    ''' </summary>
    Public Function Save() As Integer
        Try
            ' A Nothing note saves nothing and falls through to the zero result.
            If Note IsNot Nothing Then
                ' Update is chosen from the key held inside oNote; the TableName and Num_Doc
                ' properties are only read on the insert path below.
                If oNote IsNot Nothing AndAlso oNote.TabName IsNot Nothing AndAlso oNote.TabName.Trim <> String.Empty AndAlso oNote.Num_Doc > 0 Then
                    oNote.Nota = _Note
                    Return oNote.Update
                Else
                    If _TableName IsNot Nothing AndAlso _TableName.Trim <> String.Empty AndAlso _Num_Doc > 0 Then
                        oNote = New CLS_NOTAS()
                        With oNote
                            .Nota = _Note
                            .Num_Doc = _Num_Doc
                            .TabName = _TableName
                            Return .Insert
                        End With
                    Else
                        Console.WriteLine("CLS_Notes.Save -> An invalid value was passed to TableName Or Num_doc properties")
                    End If
                End If
            End If
        Catch ex As System.Exception
            Console.WriteLine("CLS_Notes.Save -> " & ex.TargetSite.Name & " " & " Error: " & ex.Message)
        End Try
        ' False converts to 0 for the Integer return, the result for every skipped or failed save.
        Return False
    End Function

End Class
End Namespace
