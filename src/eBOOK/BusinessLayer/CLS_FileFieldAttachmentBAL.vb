' Stores one file per field of a book row, identifying each attachment by BookId, SectionType,
' RowId and FieldName, and hands storage to the data-layer CLS_FileFieldAttachmentDAO in FaServer.
' Save and UploadFile check their input first, then use GetFileName to tell whether an attachment
' already exists for that key, calling Update if a name comes back and Insert if not. UploadFile
' builds the attachment from a file on disk and treats an empty file path as a request to delete.
' The validators throw on the first failed check instead of returning False. Save and UploadFile
' log failures and rethrow a new exception carrying only the message with a method prefix.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.CLS_FileFieldAttachmentDAO
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_FileFieldAttachmentBAL

#Region "Private Members"
        Private FaServer As MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_FileFieldAttachmentDAO
#End Region

#Region "Constructor"

        Public Sub New()
            FaServer = New DataLayer.CLS_FileFieldAttachmentDAO
        End Sub


#End Region

#Region "Properties"

        Public Property ConnectionString As String
            Get
                Return FaServer.ConnectionString
            End Get
            Set(ByVal value As String)
                FaServer.ConnectionString = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Get  file name
        ''' </summary>
        ''' <param name="BookId"></param>
        ''' <param name="SectionType"></param>
        ''' <param name="RowId"></param>
        ''' <param name="FieldName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFileName(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As String

            Return FaServer.GetFileName(BookId, SectionType, RowId, FieldName)

        End Function

        ''' <summary>
        ''' Gets file data
        ''' </summary>
        ''' <param name="BookId"></param>
        ''' <param name="SectionType"></param>
        ''' <param name="RowId"></param>
        ''' <param name="FieldName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFileData(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Byte()

            Return FaServer.GetFileData(BookId, SectionType, RowId, FieldName)

        End Function

        ''' <summary>
        ''' Stores the file
        ''' </summary>
        ''' <param name="FileFieldInfo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Save(ByVal FileFieldInfo As MINETRA.CoreFoundation.eBook.EntityObjects.CLS_FileFieldAttachInfo) As Integer

            Dim currentFileName As String = String.Empty

            Try

                ' FileConfigurationIsValid either returns True or throws, so this branch is always
                ' taken when it returns.
                If FileConfigurationIsValid(FileFieldInfo) Then

                    currentFileName = GetFileName(FileFieldInfo.BookId, FileFieldInfo.SectionType, FileFieldInfo.RowId, FileFieldInfo.FieldName)

                    ' An empty stored name means no attachment exists yet for this key; otherwise
                    ' the row is updated and the caller's own Id is returned, not one read from
                    ' storage.
                    If String.IsNullOrEmpty(currentFileName) Then
                        Return FaServer.Insert(FileFieldInfo)
                    Else
                        FaServer.Update(FileFieldInfo)
                        Return FileFieldInfo.Id

                    End If
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("[CLS_FileFieldAttachmentBAL].[Save]: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg) 'Propagates exceptions to the upon levels
            End Try
        End Function

        ''' <summary>
        ''' Checks run in a fixed order and the first failure throws with its own message; for
        ''' example, a zero-byte file fails on FileData before FileSize is reached. ContentType,
        ''' FieldName, FileName, SectionType and UserInitials must be non-empty, and BookId, RowId
        ''' and FileSize must be positive.
        ''' </summary>
        Public Function FileConfigurationIsValid(FileFieldInfo As MINETRA.CoreFoundation.eBook.EntityObjects.CLS_FileFieldAttachInfo) As Boolean

            If FileFieldInfo Is Nothing Then
                Throw New Exception("No data was loaded, please verify.")
            End If

            If FileFieldInfo.BookId <= 0 Then
                Throw New Exception("The BookId cannot be 0")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.ContentType) Then
                Throw New Exception("ContentType cannot be empty")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.FieldName) Then
                Throw New Exception("FieldName cannot be empty")
            End If
            If FileFieldInfo.FileData Is Nothing OrElse FileFieldInfo.FileData.Length <= 0 Then
                Throw New Exception("FileData cannot be empty")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.FileName) Then
                Throw New Exception("FileName cannot be empty")
            End If
            If FileFieldInfo.FileSize <= 0 Then
                Throw New Exception("The file size cannot be 0")
            End If
            If FileFieldInfo.RowId <= 0 Then
                Throw New Exception("The RowId cannot be 0")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.SectionType) Then
                Throw New Exception("SectionType cannot be empty")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.UserInitials) Then
                Throw New Exception("UserInitials cannot be empty")
            End If

            Return True

        End Function

        ''' <summary>
        ''' Deletes the file
        ''' </summary>
        ''' <param name="BookId"></param>
        ''' <param name="SectionType"></param>
        ''' <param name="RowId"></param>
        ''' <param name="FieldName"></param>
        ''' <remarks></remarks>
        Public Function DeleteFile(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Integer

            ' Removes by the four-part key; the returned Integer is whatever the data layer
            ' reports.
            Return FaServer.Delete(BookId, SectionType, RowId, FieldName)

        End Function

        ''' <summary>
        ''' Deletes the file
        ''' </summary>
        ''' <param name="AttachmentId"></param>
        ''' <remarks></remarks>
        Public Function DeleteFile(AttachmentId As Integer) As Integer

            ' Removes by the attachment's own id instead of the key.
            Return FaServer.Delete(AttachmentId)

        End Function

        ''' <summary>
        ''' Reads and upload a file so the system can attache it to register handled by Entity Framework
        ''' </summary>
        ''' <param name="BookId"></param>
        ''' <param name="SectionType"></param>
        ''' <param name="RowId"></param>
        ''' <param name="FieldName"></param>
        ''' <param name="UserInitials"></param>
        ''' <param name="FileFullName"></param>
        ''' <remarks></remarks>
        Public Function UploadFile(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String, UserInitials As String, FileFullName As String) As Boolean

            Dim FileName As String = String.Empty
            Dim FileContent As Byte()
            Dim FileInfo As IO.FileInfo

            Try

                ' An invalid key throws before any file work.
                If FieldConfigurationIsValid(BookId, SectionType, RowId, FieldName) Then

                    ' An empty path clears the field's attachment and reports True without
                    ' touching the disk.
                    If String.IsNullOrEmpty(FileFullName) Then
                        FaServer.Delete(BookId, SectionType, RowId, FieldName)
                        Return True
                    End If

                    ' HasExtension guarantees a non-empty Extension, which becomes ContentType and
                    ' must pass the ContentType check. A missing file, or one without an
                    ' extension, falls through and the function returns False.
                    If IO.File.Exists(FileFullName) AndAlso IO.Path.HasExtension(FileFullName) Then

                        FileInfo = New IO.FileInfo(FileFullName)

                        ' The stored name is read before the new attachment is built, and only
                        ' whether it is empty is used, to choose Insert or Update.
                        If FileInfo.Exists Then

                            ' Get the current file name if is already stored
                            FileName = GetFileName(BookId, SectionType, RowId, FieldName)

                            'Reads the file
                            FileContent = CLS_FileAccess.GetFileAsByteArray(FileInfo.FullName)

                            ' FileSize is taken from the bytes actually read. So for report.xlsx
                            ' of 3000 bytes, FileSize is 3000, ContentType is ".xlsx" and FileName
                            ' is "report.xlsx"; UploadDate is the local time of the call.
                            Dim NewAttachment As New MINETRA.CoreFoundation.eBook.EntityObjects.CLS_FileFieldAttachInfo With {
                            .BookId = BookId,
                            .ContentType = FileInfo.Extension,
                            .FieldName = FieldName,
                            .FileData = FileContent,
                            .FileName = FileInfo.Name,
                                .FileSize = FileContent.Length,
                            .RowId = RowId,
                            .SectionType = SectionType,
                                .UploadDate = Now,
                            .UserInitials = UserInitials
                            }

                            If FileConfigurationIsValid(NewAttachment) Then

                                If String.IsNullOrEmpty(FileName) Then
                                    FaServer.Insert(NewAttachment)
                                Else
                                    FaServer.Update(NewAttachment)
                                End If

                            End If

                            ' True is returned once Insert or Update has run; the data-layer
                            ' result is not passed on.
                            Return True

                        End If
                    End If

                End If

            Catch ex As Exception
                ' Only the original message is kept, prefixed with the class and method name.
                Dim msg As String = String.Format("[CLS_FileFieldAttachmentBAL].[UploadFile]: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Checks only the four key parts, in the same throw-on-first-failure style as
        ''' FileConfigurationIsValid, and never returns False.
        ''' </summary>
        Public Function FieldConfigurationIsValid(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Boolean

            If BookId <= 0 Then
                Throw New Exception("The BookId cannot be 0")
            End If
            If String.IsNullOrEmpty(SectionType) Then
                Throw New Exception("SectionType cannot be empty")
            End If
            If RowId <= 0 Then
                Throw New Exception("The RowId cannot be 0")
            End If
            If String.IsNullOrEmpty(FieldName) Then
                Throw New Exception("FieldName cannot be empty")
            End If

            Return True

        End Function

#End Region

    End Class

End Namespace
