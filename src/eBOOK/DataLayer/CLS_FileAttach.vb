Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Files attached to records (table FileAttach). FileSize is kept from FileData on every write
    ''' (an update without FileData keeps the stored data); the lists leave FileData out unless asked for it.
    ''' </summary>
    Public Class CLS_FileAttach

        ''' <summary>
        ''' Table name used by Insert, Update and FindBy; the other queries name FileAttach in their
        ''' SQL.
        ''' </summary>
        Private Const TableName As String = "FileAttach"
        ''' <summary>
        ''' The help columns leave out FileData, so lists and help tables do not load file contents.
        ''' </summary>
        Private Const HelpColumns As String = "Id, ProgramSec, IdSec, FileName, ContentType, FileSize"

        ''' <summary>
        ''' Stays Nothing until set; the property then uses the system connection string.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' FileData is added only on request; for example, True gives the six help columns plus
        ''' FileData.
        ''' </summary>
        Private Shared Function Columns(IncludeFileData As Boolean) As String
            Return If(IncludeFileData, HelpColumns & ", FileData", HelpColumns)
        End Function

        Public Function GetFileAttach(ProgramSec As String, SectionId As Integer, IncludeFileData As Boolean) As CLS_FileAttachInfo
            ' Defaults to the first attachment, the one with the lowest Id.
            Return GetFileAttach(ProgramSec, SectionId, IncludeFileData, False)
        End Function

        ''' <summary>The first attachment of the record, or its last one with LastRecord; an empty one (Id 0) when none.</summary>
        Public Function GetFileAttach(ProgramSec As String, SectionId As Integer, IncludeFileData As Boolean, LastRecord As Boolean) As CLS_FileAttachInfo
            ' TOP 1 with ORDER BY Id gives the lowest Id, and DESC gives the highest. The record
            ' is matched by the program section plus its Id.
            Dim table = SqlHelper.ExecuteDatatable("SELECT TOP 1 " & Columns(IncludeFileData) & " FROM FileAttach WHERE ProgramSec = @ProgramSec AND IdSec = @IdSec ORDER BY Id" & If(LastRecord, " DESC", ""),
                ConnectionString, New SqlParameter("@ProgramSec", ProgramSec), New SqlParameter("@IdSec", SectionId))
            ' Unlike the by-Id overload, this one never returns Nothing; an empty object with Id 0
            ' stands for none.
            Return If(SQLFunctions.ToEntities(Of CLS_FileAttachInfo)(table).FirstOrDefault, New CLS_FileAttachInfo)
        End Function

        Public Function GetFileAttach(Id As Integer, IncludeFileData As Boolean) As CLS_FileAttachInfo
            Dim table = SqlHelper.ExecuteDatatable("SELECT " & Columns(IncludeFileData) & " FROM FileAttach WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            ' Returns Nothing when no row has that Id.
            Return SQLFunctions.ToEntities(Of CLS_FileAttachInfo)(table).FirstOrDefault
        End Function

        Public Function GetFileData(Id As Integer) As Byte()
            ' Reads the row with its data and gives Nothing for an unknown Id.
            Dim info = GetFileAttach(Id, True)
            Return If(info Is Nothing, Nothing, info.FileData)
        End Function

        Public Function GetFileData(ProgramSec As String, IdSec As Integer, LastRecord As Boolean) As Byte()
            ' With no attachment, the data of the empty object is returned.
            Dim info = GetFileAttach(ProgramSec, IdSec, True, LastRecord)
            Return If(info Is Nothing, Nothing, info.FileData)
        End Function

        Public Function Insert(FileAttach As CLS_FileAttachInfo) As Integer
            ' FileSize comes from the bytes themselves, so any size the caller set is replaced; no
            ' data gives 0.
            FileAttach.FileSize = If(FileAttach.FileData Is Nothing, 0, FileAttach.FileData.Length)
            Return SQLFunctions.Insert(TableName, FileAttach, "Id", ConnectionString)
        End Function

        Public Function Update(FileAttach As CLS_FileAttachInfo) As Integer
            ' Without new data, the stored bytes are read back, so the update keeps the file and
            ' its size. For an unknown Id they stay Nothing and the size becomes 0.
            If FileAttach.FileData Is Nothing Then FileAttach.FileData = GetFileData(FileAttach.Id)
            ' The size is computed after that reload, so it matches the bytes actually written.
            FileAttach.FileSize = If(FileAttach.FileData Is Nothing, 0, FileAttach.FileData.Length)
            Return SQLFunctions.Update(TableName, FileAttach, "Id", ConnectionString)
        End Function

        Public Function Delete(Id As Integer) As Integer
            ' A real delete that removes the row together with its data; returns the number of
            ' rows removed.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM FileAttach WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            ' Every attachment, without its data, ordered by Id.
            Return SqlHelper.ExecuteDatatable("SELECT " & HelpColumns & " FROM FileAttach ORDER BY Id", ConnectionString)
        End Function

        Public Function FindBy(FileAttach As CLS_FileAttachInfo, IncludeFile As Boolean) As List(Of CLS_FileAttachInfo)
            ' The column list decides whether results carry FileData; with False, their FileData
            ' stays unset.
            Return SQLFunctions.FindBy(TableName, FileAttach, ConnectionString, Columns(IncludeFile))
        End Function

        Public Function SimpleHelpFindBy(FileAttach As CLS_FileAttachInfo) As List(Of CLS_FileAttachInfo)
            ' Help searches never load file contents.
            Return FindBy(FileAttach, False)
        End Function

        ''' <summary>Replaces the stored data of a report query (table Ef_TempCrystal); returns the rows changed.</summary>
        Public Function UpdatedbEf_TempCrystal(Id As Integer, FileData As Byte()) As Integer
            ' Works on Ef_TempCrystal, not FileAttach, and changes no FileSize; an unknown Id
            ' gives 0.
            Return SqlHelper.ExecuteNonQuery("UPDATE Ef_TempCrystal SET FileData = @FileData WHERE Id = @Id", ConnectionString,
                New SqlParameter("@FileData", FileData), New SqlParameter("@Id", Id))
        End Function

    End Class

End Namespace
