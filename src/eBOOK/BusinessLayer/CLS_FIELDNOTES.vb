' Wraps one field note, tied to a book, document number, field name, section type and detail row,
' around the data-layer CLS_NOTAS_CAMPO record. The Id constructor loads a record and copies its
' columns into the properties. Save copies the properties back and picks Update or Insert by
' whether Id is above zero. The shared FindBy turns every property a sample note changed from its
' default into a filter and maps the matching records back. Failures are written to the console
' instead of thrown, so callers see default values, 0 or Nothing.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace eBook.BusinessLayer

    Public Class CLS_FIELDNOTES

#Region "Private Members"

        ''' <summary>
        ''' Data-layer record last used by loadNote or Save; each call replaces it, so it carries no
        ''' state from one operation to the next.
        ''' </summary>
        Dim dato As CLS_NOTAS_CAMPO
#End Region

#Region "Constructors"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Loads note Id at once; if it is not found or the load fails, the properties keep their
        ''' defaults and Id stays 0.
        ''' </summary>
        Public Sub New(ByVal Id As Integer)

            loadNote(Id)
        End Sub

#End Region

#Region "Properties"

        Public Property Id As Integer

        Public Property BookId As Integer

        Public Property NumDoc As Integer

        Public Property FieldName As String = String.Empty

        Public Property SectionType As String = String.Empty

        Public Property DetailRow As Integer

        Public Property Note As String = String.Empty


#End Region

#Region "Private Methods"

        Private Sub loadNote(ByVal noteId As Integer)

            Try
                dato = New CLS_NOTAS_CAMPO(noteId)

                ' An Id of 0 or less from the data layer means no row matched; SectionType is held
                ' there as one character and turned back into a string here.
                If (dato.Id > 0) Then

                    With dato
                        Me.Id = .Id
                        Me.BookId = .Cve_Bloq
                        Me.NumDoc = .Num_Doc
                        Me.FieldName = .Campo
                        Me.SectionType = CStr(.Tipo_Sec)
                        Me.DetailRow = .Renglon
                        Me.Note = .Nota
                    End With
                Else
                    Console.Write("Record not found")
                End If

            Catch ex As Exception
                Console.WriteLine("Error in " & ex.TargetSite.Name & ": " & ex.Message)
            End Try


        End Sub
#End Region

#Region "Public Methods"

#Region "Save"
        Public Function Save() As Integer

            Try
                ' A positive Id reloads the stored row first, so the assignments below overwrite
                ' an existing record; Id 0 starts a blank record for Insert.
                If (Me.Id > 0) Then
                    dato = New CLS_NOTAS_CAMPO(Me.Id)

                Else
                    dato = New CLS_NOTAS_CAMPO
                End If

                'assign value
                With dato
                    .Campo = Me.FieldName
                    .Cve_Bloq = Me.BookId
                    .Nota = Me.Note
                    .Num_Doc = Me.NumDoc
                    .Renglon = Me.DetailRow
                    ' CChar keeps only the first character, so a SectionType of "AB" is saved as
                    ' "A".
                    .Tipo_Sec = CChar(Me.SectionType)

                    ' The result is whatever Update or Insert returns; Me.Id is not changed here,
                    ' and after an exception the function falls through and returns 0.
                    If (Me.Id > 0) Then
                        Return .Update

                    Else
                        Return .Insert
                    End If

                End With

            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
            End Try

        End Function
#End Region

#Region "FindBy"
        Public Shared Function FindBy(ByVal Note As CLS_FIELDNOTES) As CLS_FIELDNOTES()

            Dim aNotas() As CLS_NOTAS_CAMPO
            Dim aNotasLogic() As CLS_FIELDNOTES = Nothing
            Dim dataFilter As CLS_NOTAS_CAMPO
            Dim Default_Note As CLS_FIELDNOTES

            Try

                If (Note IsNot Nothing) Then
                    Dim i As Integer
                    ' A freshly built note holds every property's default (0 or empty string), so
                    ' each comparison below adds a filter only for properties the caller changed;
                    ' a property set back to 0 or an empty string cannot be searched for.
                    Default_Note = New CLS_FIELDNOTES
                    dataFilter = New CLS_NOTAS_CAMPO

                    If (Note.BookId <> Default_Note.BookId) Then dataFilter.Cve_Bloq = Note.BookId
                    If (Note.DetailRow <> Default_Note.DetailRow) Then dataFilter.Renglon = Note.DetailRow
                    If (Note.FieldName <> Default_Note.FieldName) Then dataFilter.Campo = Note.FieldName
                    If (Note.Id <> Default_Note.Id) Then dataFilter.Id = Note.Id
                    If (Note.Note <> Default_Note.Note) Then dataFilter.Nota = Note.Note
                    If (Note.NumDoc <> Default_Note.NumDoc) Then dataFilter.Num_Doc = Note.NumDoc
                    If (Note.SectionType <> Default_Note.SectionType) Then dataFilter.Tipo_Sec = CChar(Note.SectionType)


                    aNotas = CLS_NOTAS_CAMPO.findBy(dataFilter)

                    If (aNotas IsNot Nothing) Then
                        ' Starts as an empty array that grows by one slot for each non-null
                        ' record, so three results with one Nothing give two elements; if findBy
                        ' returns Nothing the result stays Nothing.
                        ReDim aNotasLogic(-1)

                        For i = 0 To aNotas.Length - 1
                            If (Not aNotas(i) Is Nothing) Then
                                ReDim Preserve aNotasLogic(aNotasLogic.Length)
                                aNotasLogic(aNotasLogic.Length - 1) = New CLS_FIELDNOTES

                                With aNotasLogic(aNotasLogic.Length - 1)
                                    .Id = aNotas(i).Id
                                    .BookId = aNotas(i).Cve_Bloq
                                    .DetailRow = aNotas(i).Renglon
                                    .FieldName = aNotas(i).Campo
                                    .Note = aNotas(i).Nota
                                    .NumDoc = aNotas(i).Num_Doc
                                    .SectionType = CStr(aNotas(i).Tipo_Sec)
                                End With
                            End If
                        Next
                    End If


                    ' A Nothing argument skips this block and the function returns Nothing.
                    Return aNotasLogic
                End If
            Catch ex As Exception
                Console.WriteLine("Error in " & ex.TargetSite.Name & ": " & ex.Message)
            End Try
        End Function
#End Region

#End Region


    End Class

End Namespace
