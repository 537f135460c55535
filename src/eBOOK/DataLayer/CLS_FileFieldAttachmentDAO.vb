Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Files attached to single fields (table FileFieldAttachment), one per BookId, SectionType,
    ''' RowId and FieldName: that key, not Id, identifies the row to read, update or delete.
    ''' </summary>
    Public Class CLS_FileFieldAttachmentDAO

        ''' <summary>
        ''' TableName is used only by Insert; the other queries write FileFieldAttachment into their
        ''' SQL text, so renaming the table means changing both places.
        ''' </summary>
        Private Const TableName As String = "FileFieldAttachment"
        ''' <summary>
        ''' Starts with a space so it can be appended straight after a table name or a SET list; its
        ''' four parameter names must match the ones KeyParameters creates.
        ''' </summary>
        Private Const KeyFilter As String = " WHERE BookId = @BookId AND SectionType = @SectionType AND RowId = @RowId AND FieldName = @FieldName"

        ''' <summary>
        ''' Stays Nothing until a caller sets ConnectionString, and the getter then falls back to
        ''' the global system connection string.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' The fallback is read on every use, so an instance never given a connection
                ' string follows whatever the global setting currently is.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Builds new parameters on each call, so each command gets its own SqlParameter objects;
        ''' Update appends its SET parameters to this array.
        ''' </summary>
        Private Shared Function KeyParameters(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As SqlParameter()
            Return {New SqlParameter("@BookId", BookId), New SqlParameter("@SectionType", SectionType), New SqlParameter("@RowId", RowId), New SqlParameter("@FieldName", FieldName)}
        End Function

        ''' <summary>The stored file name; Nothing when the field has no attachment.</summary>
        Public Function GetFileName(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As String
            Dim value = SqlHelper.ExecuteScalar("SELECT FileName FROM FileFieldAttachment" & KeyFilter, ConnectionString, KeyParameters(BookId, SectionType, RowId, FieldName))
            ' A missing row and a row whose FileName is NULL both come back as Nothing, so callers
            ' cannot tell the two apart from this result.
            Return If(value Is Nothing OrElse value Is DBNull.Value, Nothing, value.ToString)
        End Function

        Public Function GetFileData(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Byte()
            Dim value = SqlHelper.ExecuteScalar("SELECT FileData FROM FileFieldAttachment" & KeyFilter, ConnectionString, KeyParameters(BookId, SectionType, RowId, FieldName))
            ' The column is expected to hold binary data; a NULL or missing FileData yields
            ' Nothing, not an empty array.
            Return If(value Is Nothing OrElse value Is DBNull.Value, Nothing, CType(value, Byte()))
        End Function

        Public Function Insert(Attachment As CLS_FileFieldAttachInfo) As Integer
            ' Id is treated as the generated key; nothing here checks whether the four-field key
            ' already has a row, so GetFileName can be used first when a second attachment for one
            ' field must be avoided.
            Return SQLFunctions.Insert(TableName, Attachment, "Id", ConnectionString)
        End Function

        Public Function Update(Attachment As CLS_FileFieldAttachInfo) As Integer
            ' The row is matched by the four-field key, not by Attachment.Id, and every stored
            ' column is overwritten; the result is 0 when the field has no attachment yet, in
            ' which case Insert is needed instead.
            With Attachment
                Return SqlHelper.ExecuteNonQuery("UPDATE FileFieldAttachment SET FileName = @FileName, ContentType = @ContentType, FileSize = @FileSize, FileData = @FileData, " &
                    "UserInitials = @UserInitials, UploadDate = @UploadDate" & KeyFilter, ConnectionString,
                    KeyParameters(.BookId, .SectionType, .RowId, .FieldName).Concat({New SqlParameter("@FileName", .FileName), New SqlParameter("@ContentType", .ContentType),
                    New SqlParameter("@FileSize", .FileSize), New SqlParameter("@FileData", .FileData), New SqlParameter("@UserInitials", .UserInitials),
                    New SqlParameter("@UploadDate", .UploadDate)}).ToArray)
            End With
        End Function

        Public Function Delete(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Integer
            ' Returns the number of rows removed, 0 when the field had no attachment.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM FileFieldAttachment" & KeyFilter, ConnectionString, KeyParameters(BookId, SectionType, RowId, FieldName))
        End Function

        Public Function Delete(AttachmentId As Integer) As Integer
            ' Removes by Id alone, for when the attachment's Id is known but its book, section,
            ' row and field are not.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM FileFieldAttachment WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", AttachmentId))
        End Function

    End Class

End Namespace
