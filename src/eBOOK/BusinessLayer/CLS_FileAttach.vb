' Handles file attachments through the data-layer CLS_FileAttach held in FaServer, to which most
' methods and ConnectionString forward directly. Save picks Update or Insert by the attachment's
' Id. UploadFileData reads a local file into the attachment and then calls Save. DownloadFileData
' writes stored bytes to a folder when the local copy is missing or differs in size.
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace eBook.BusinessLayer

    Public Class CLS_FileAttach

#Region "Private Members"
        Private FaServer As MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_FileAttach
#End Region

#Region "Constructor"

        Public Sub New()
            FaServer = New DataLayer.CLS_FileAttach
        End Sub


#End Region

#Region "Properties"

        ''' <summary>
        ''' Passes straight through to the data layer, so reading it returns whatever FaServer
        ''' currently holds.
        ''' </summary>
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

        Public Function GetFileAttach(ProgramSec As String, SectionId As Integer, IncludeFileData As Boolean) As EntityObjects.CLS_FileAttachInfo

            Return FaServer.GetFileAttach(ProgramSec, SectionId, IncludeFileData)

        End Function

        Public Function GetFileAttach(ProgramSec As String, SectionId As Integer, IncludeFileData As Boolean, LastRecord As Boolean) As EntityObjects.CLS_FileAttachInfo

            Return FaServer.GetFileAttach(ProgramSec, SectionId, IncludeFileData, LastRecord)

        End Function

        Public Function GetFileAttach(ByVal Id As Integer, IncludeFileData As Boolean) As EntityObjects.CLS_FileAttachInfo

            Return FaServer.GetFileAttach(Id, IncludeFileData)

        End Function

        Public Function GetFileData(ByVal Id As Integer) As Byte()

            Return FaServer.GetFileData(Id)

        End Function

        Public Function GetFileData(ByVal ProgramSec As String, ByVal IdSec As Integer) As Byte()

            ' Fetches by section name and section id, passing True as the third argument of the
            ' data-layer overload; DownloadFileData uses this to refill FileData.
            Return FaServer.GetFileData(ProgramSec, IdSec, True)

        End Function

        Public Function Save(ByVal FileAttachInfo As EntityObjects.CLS_FileAttachInfo) As Integer

            Try

                With FileAttachInfo

                    ' A positive Id updates the existing row and returns that same Id; otherwise
                    ' the result of Insert is returned. Errors are logged and rethrown.
                    If (.Id > 0) Then

                        FaServer.Update(FileAttachInfo)
                        Return .Id

                    Else
                        Return FaServer.Insert(FileAttachInfo)
                    End If

                End With

            Catch ex As Exception
                Console.WriteLine(String.Format("Error: {0}", ex.Message))
                Throw ex
            End Try
        End Function

        Public Sub Delete(ByVal Id As Integer)
            FaServer.Delete(Id)
        End Sub

        Public Function DownloadFileData(ByVal FileAttachInfo As EntityObjects.CLS_FileAttachInfo, Path As String) As String

            'Recupera el archivo y lo guarda en la ruta especificada
            Dim FinalPath As String = String.Empty, Result As String = String.Empty

            Try
                ' A null or blank Path, or an empty FileName below, raises an exception with an
                ' empty message that the handler logs and rethrows, so no path is returned.
                If (Path IsNot Nothing) AndAlso (Path.Trim() <> String.Empty) Then

                    Path = PROCNASA.Funciones.mod_path_(Path)

                    If Not String.IsNullOrEmpty(FileAttachInfo.FileName) Then

                        If Not System.IO.Directory.Exists(Path) Then
                            System.IO.Directory.CreateDirectory(Path)
                        End If

                        ' Joined by plain concatenation, so any separator between folder and name
                        ' has to come from the normalized Path.
                        FinalPath = Path + FileAttachInfo.FileName

                        Dim fi As New System.IO.FileInfo(FinalPath)

                        ' Empty or missing bytes are loaded from storage before the checks below.
                        If (FileAttachInfo.FileData Is Nothing) OrElse (FileAttachInfo.FileData.Length <= 0) Then
                            FileAttachInfo.FileData = Me.GetFileData(FileAttachInfo.ProgramSec, FileAttachInfo.IdSec)
                        End If

                        ' A missing file is fetched again and written only if the fetch returned
                        ' data.
                        If Not fi.Exists Then
                            FileAttachInfo.FileData = Me.GetFileData(FileAttachInfo.ProgramSec, FileAttachInfo.IdSec)
                            If Not (FileAttachInfo.FileData Is Nothing) Then
                                CLS_FileAccess.WriteFile(FinalPath, FileAttachInfo.FileData)
                            End If
                        Else
                            ' An existing file is rewritten only when its size on disk differs
                            ' from FileSize. For example, 2048 bytes on disk against a FileSize of
                            ' 4096 triggers a new fetch and write, while equal sizes leave the
                            ' file untouched. The path is returned in every case that reaches the
                            ' end of this block.
                            If (fi.Length <> FileAttachInfo.FileSize) Then
                                FileAttachInfo.FileData = Me.GetFileData(FileAttachInfo.ProgramSec, FileAttachInfo.IdSec)

                                If (FileAttachInfo.FileData IsNot Nothing) AndAlso (FileAttachInfo.FileData.Length > 0) Then
                                    CLS_FileAccess.WriteFile(FinalPath, FileAttachInfo.FileData)
                                End If
                            End If
                        End If

                        Return FinalPath
                    Else
                        Throw New Exception(String.Empty)
                    End If
                Else
                    Throw New Exception(String.Empty)
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format("Error al obtener el archivo de clase: {0}", ex.Message))
                Throw ex

            End Try

            Return Result

        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return FaServer.GetSimpleHelpTable()
        End Function

        Public Function UploadFileData(ByVal FileAttachInfo As EntityObjects.CLS_FileAttachInfo, ByVal FileFullName As String) As Integer

            Try
                Dim Bin_file As Byte()
                'Trae la informacion del archivo que enviaron a adjuntar
                Dim fi As New System.IO.FileInfo(FileFullName)

                If fi.Exists Then

                    Using TargetStream As New System.IO.FileStream(fi.FullName, System.IO.FileMode.Open,
                                                        System.IO.FileAccess.Read)

                    ' The buffer is sized from the stream length, so a 5000-byte file gives
                    ' indexes 0 to 4999.
                    ReDim Bin_file(CInt(TargetStream.Length) - 1)

                    TargetStream.Read(Bin_file, 0, CInt(TargetStream.Length))

                    ' 10485760 is 10 × 1024 × 1024 bytes; the check runs after the read, so a file
                    ' of 10485761 bytes is read in full and then rejected with an empty-message
                    ' exception.
                    If (TargetStream.Length > 10485760) Then  ' 10mb
                        TargetStream.Close()
                        Throw New Exception("")
                    End If

                    'Asigna los datos de la clase que se envió a adjuntar
                    FileAttachInfo.FileName = fi.Name
                    'Se agrega el archivo al binario de la clase
                    FileAttachInfo.FileData = Bin_file
                    'Consulta la información del archivo
                    FileAttachInfo.ContentType = fi.Extension
                    'Guarda el archivo y la información en la base de datos
                    TargetStream.Close()
                    End Using

                    ' Save chooses Insert or Update from the Id the caller already set on
                    ' FileAttachInfo; ContentType was set to the extension including its dot, such
                    ' as ".pdf".
                    Return Save(FileAttachInfo)

                Else
                    ' A path that does not name an existing file ends here.
                    Throw New Exception(String.Empty)
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function FindBy(FileAttach As EntityObjects.CLS_FileAttachInfo, IncludeFile As Boolean) As List(Of EntityObjects.CLS_FileAttachInfo)
            Return FaServer.FindBy(FileAttach, IncludeFile)
        End Function

        Public Function SimpleHelpFindBy(FileAttach As EntityObjects.CLS_FileAttachInfo) As List(Of EntityObjects.CLS_FileAttachInfo)
            Return FaServer.SimpleHelpFindBy(FileAttach)
        End Function

        ''' <summary>
        ''' Actualiza los datos de las consultas de cristal para que los pueda leer tambien en los servidores de windows
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateTempCrystal(idEf_TemCrystal As Integer, filedata As Byte()) As Integer

            Try
                ' Any failure from the data layer is logged and rethrown.
                Return FaServer.UpdatedbEf_TempCrystal(idEf_TemCrystal, filedata)
            Catch ex As Exception
                Console.WriteLine(String.Format("Error: {0}", ex.Message))
                Throw ex
            End Try
        End Function

#End Region


    End Class

End Namespace
