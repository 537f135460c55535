' Wraps the CLS_CONFIG99 data layer to read, save and reset the client configuration, and writes
' its stored image and logo out as files on disk. The Clear methods reset the record to the
' default names. The GetPublished methods decide which file should be shown and may write it to
' disk. The Install methods call those resolvers and replace the stored image or logo only when
' the resolved name is still the default. The Clear and Install methods load the record with
' GetConfig(String.Empty); when no record with Id above 0 is found, Clear changes nothing and
' Install throws.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Estuder.BusinessLayer
''' <summary>
''' Manages the stored client configuration record and its background image and logo. Each is kept
''' as bytes plus a file name, and the names Lorvavex.jpg and LorvavexLogo.gif stand for the
''' built-in defaults.
''' </summary>
Public Class CLS_ClientConfiguration

    ''' <summary>
    ''' Single data-layer instance behind every method; the ConnectionString property reads and
    ''' writes its connection string directly.
    ''' </summary>
    Dim configClientDL As New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_CONFIG99

    Public Property ConnectionString() As String
        Get
            Return configClientDL.ConnectionString
        End Get
        Set(ByVal Value As String)
            configClientDL.ConnectionString = Value
        End Set
    End Property

    Public Function GetConfig() As CLS_EstuderConfigurationInfo

        ' The source is chosen by the global LoadFromDbMinetra flag. The GetConfig(UserName)
        ' overload ignores that flag.
        If PROCNASA.GLOBAL.LoadFromDbMinetra = True Then
            Return configClientDL.GetConfigDbMinetra
        End If
        Return configClientDL.GetConfig
    End Function

    Public Function GetConfig(ByVal UserName As String) As CLS_EstuderConfigurationInfo
        Return configClientDL.GetConfig(UserName)
    End Function

    ''' <summary>
    ''' An Id of 0 marks a record not yet stored, so it is inserted; any other Id updates the
    ''' existing record. The data layer's return value is passed through.
    ''' </summary>
    Public Function Save(ByVal ConfigInfo As CLS_EstuderConfigurationInfo) As Integer
        If ConfigInfo.Id = 0 Then
            Return configClientDL.Insert(ConfigInfo)
        End If
        Return configClientDL.Update(ConfigInfo)
    End Function


    Public Function ClearImage() As Integer
        Try
            ' Nothing is changed when there is no stored record (Nothing or Id 0).
            Dim ConfigInfo As CLS_EstuderConfigurationInfo = configClientDL.GetConfig(String.Empty)
            If ConfigInfo IsNot Nothing AndAlso ConfigInfo.Id > 0 Then
                ' An empty array rather than Nothing, together with the default name, sends a
                ' later GetPublishedImageName down its default branch.
                Dim imageValue As Byte() = {}
                ConfigInfo.Image = imageValue
                ConfigInfo.ImageName = ("Lorvavex.jpg")
                configClientDL.Update(ConfigInfo)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al limpiar la imagen de fondo {0}", ex.Message))
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a path that can be shown as the background image, writing a file when needed. For
    ''' the default name (compared ignoring case), if Lorvavex.jpg is missing from the current
    ''' directory, the embedded resource is saved there as JPEG and the full path is returned;
    ''' otherwise the bare name is returned. For a custom name it returns the stored path if that
    ''' exists, else a same-named file in the current directory, else the stored bytes written to
    ''' that file. Failing all of these it returns the default name, which the Install methods treat
    ''' as permission to replace.
    ''' </summary>
    Public Function GetPublishedImageName(ByVal ConfigInfo As CLS_EstuderConfigurationInfo) As String
        Dim result As String = "Lorvavex.jpg"
        Try
            If ConfigInfo IsNot Nothing Then
                If String.Compare(ConfigInfo.ImageName, "Lorvavex.jpg", True) = 0 Then
                    If Not IO.File.Exists("Lorvavex.jpg") Then
                        Dim fullImageName As String = IO.Path.Combine(Environment.CurrentDirectory, "Lorvavex.jpg")
                        Dim imageBytes As Byte() = PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.Lorvavex, Drawing.Imaging.ImageFormat.Jpeg)
                        PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(fullImageName, imageBytes)
                        result = fullImageName
                    End If
                Else
                    Dim fullDBImage As String = ConfigInfo.ImageName
                    If IO.File.Exists(fullDBImage) Then
                        result = ConfigInfo.ImageName
                    Else
                        ' Keeps only the text after the last backslash, so img\fondo.png becomes
                        ' fondo.png in the current directory. A name with no backslash gives
                        ' LastIndexOf -1, so the whole name is kept.
                        Dim localImagePath As String = IO.Path.Combine(Environment.CurrentDirectory, fullDBImage.Substring(fullDBImage.LastIndexOf("\") + 1))
                        If IO.File.Exists(localImagePath) Then
                            result = localImagePath
                        Else
                            ' Fetched only when neither file exists; an empty or Nothing result
                            ' leaves the default name as the answer.
                            Dim imageBytes As Byte() = configClientDL.GetImageData()
                            If imageBytes IsNot Nothing AndAlso imageBytes.Length > 0 Then
                                PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(localImagePath, imageBytes)
                                result = localImagePath
                            End If
                        End If
                    End If
                End If
            Else
                ' A Nothing configuration is treated as an error, logged and rethrown by the catch
                ' below.
                Throw New Exception("No se pudo bbtener la configuración del cliente")
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al obtener la imagen de fondo {0}", ex.Message))
            Throw ex
        End Try
        Return result
    End Function

    Public Function InstallBackgroundImage(ImageFullPath As String) As Boolean
        Try
            ' A path that does not exist returns False without loading the configuration.
            If IO.File.Exists(ImageFullPath) Then
                Dim ConfigInfo As CLS_EstuderConfigurationInfo = configClientDL.GetConfig(String.Empty)
                If ConfigInfo IsNot Nothing AndAlso ConfigInfo.Id > 0 Then
                    ' Installs only when the resolved name contains Lorvavex.jpg; otherwise
                    ' returns False and keeps the current image. GetPublishedImageName may write a
                    ' file as a side effect.
                    If InStr(GetPublishedImageName(ConfigInfo), "Lorvavex.jpg") > 0 Then
                        ' The bytes are read now and stored with the full path as the name. A
                        ' later GetPublishedImageName then finds that path or falls back to the
                        ' stored bytes.
                        ConfigInfo.Image = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(ImageFullPath)
                        ConfigInfo.ImageName = ImageFullPath
                        Me.Save(ConfigInfo)
                        Return True
                    End If
                Else
                    Throw New Exception("No se pudo obtener la configuración de cliente")
                End If
            End If
        Catch ex As Exception
            Dim strMessage As String = String.Format("Error al instalar la imagen de fondo {0}", ex.Message)
            Console.WriteLine(strMessage)
            ' Only the message is kept: the new exception has no inner exception, so the original
            ' stack never reaches the caller.
            Throw New Exception(strMessage)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same rules as the path overload, except the caller supplies both bytes and name and no file
    ''' existence check is made; ImagePath is stored as given.
    ''' </summary>
    Public Function InstallBackgroundImage(ImageBytes As Byte(), ImagePath As String) As Boolean
        Try
            Dim ConfigInfo As CLS_EstuderConfigurationInfo = configClientDL.GetConfig(String.Empty)
            If ConfigInfo IsNot Nothing AndAlso ConfigInfo.Id > 0 Then
                If InStr(GetPublishedImageName(ConfigInfo), "Lorvavex.jpg") > 0 Then
                    ConfigInfo.Image = ImageBytes
                    ConfigInfo.ImageName = ImagePath
                    Me.Save(ConfigInfo)
                    Return True
                End If
            Else
                Throw New Exception("No se pudo obtener la configuración de cliente")
            End If
        Catch ex As Exception
            Dim message As String = String.Format("Error al instalar la imagen de fondo {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
        Return False
    End Function

    Public Function ClearLogoImage() As Integer
        Try
            Dim configInfo As CLS_EstuderConfigurationInfo = configClientDL.GetConfig(String.Empty)
            If configInfo IsNot Nothing AndAlso configInfo.Id > 0 Then
                ' An empty array plus the default name keeps GetPublishedLogoImageName on its
                ' default branch, which returns the name without writing a file.
                Dim imageValue As Byte() = {}
                configInfo.LogoFileData = imageValue
                configInfo.LogoFileName = ("LorvavexLogo.gif")
                configClientDL.Update(configInfo)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al limpiar el logo {0}", ex.Message))
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike the background image, the default logo name is returned as it is and never written
    ''' out from resources. A custom name that exists is returned. Otherwise the stored logo bytes
    ''' are written to that same stored path, not the current directory, and the name is returned.
    ''' With no stored bytes the default name comes back, so InstallLogoImage may then replace the
    ''' logo.
    ''' </summary>
    Public Function GetPublishedLogoImageName(ByVal ConfigInfo As CLS_EstuderConfigurationInfo) As String
        Dim result As String = "LorvavexLogo.gif"
        Try
            If ConfigInfo IsNot Nothing Then
                If String.Compare(ConfigInfo.LogoFileName, "LorvavexLogo.gif", True) <> 0 Then
                    Dim fullDBImage As String = ConfigInfo.LogoFileName
                    If IO.File.Exists(fullDBImage) Then
                        result = ConfigInfo.LogoFileName
                    Else
                        Dim logoBytes As Byte() = configClientDL.GetLogoFileData
                        If logoBytes IsNot Nothing AndAlso logoBytes.Length > 0 Then
                            ' Writes to the full stored path; any failure there is logged and
                            ' rethrown by the catch below.
                            PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(fullDBImage, logoBytes)
                            result = ConfigInfo.LogoFileName
                        End If
                    End If
                End If
            Else
                Throw New Exception("No se pudo bbtener la configuración del cliente")
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al obtener el logo {0}", ex.Message))
            Throw ex
        End Try
        Return result
    End Function

    Public Function GetLogoFileData() As Byte()
        Return configClientDL.GetLogoFileData
    End Function

    Public Function InstallLogoImage(LogoFullPath As String) As Boolean
        Try
            ' A missing file returns False without touching the stored configuration.
            If IO.File.Exists(LogoFullPath) Then
                Dim configInfo As CLS_EstuderConfigurationInfo = configClientDL.GetConfig(String.Empty)
                If configInfo IsNot Nothing AndAlso configInfo.Id > 0 Then
                    ' Installs only when the resolved logo name contains LorvavexLogo.gif;
                    ' otherwise returns False.
                    If InStr(GetPublishedLogoImageName(configInfo), "LorvavexLogo.gif") > 0 Then
                        ' The logo bytes are read from the file now, and the full path becomes the
                        ' stored name that GetPublishedLogoImageName checks first.
                        configInfo.LogoFileData = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(LogoFullPath)
                        configInfo.LogoFileName = LogoFullPath
                        Me.Save(configInfo)
                        Return True
                    End If
                Else
                    Throw New Exception("No se pudo obtener la configuración de cliente")
                End If
            End If
        Catch ex As Exception
            Dim strMessage As String = String.Format("Error al instalar el logo {0}", ex.Message)
            Console.WriteLine(strMessage)
            Throw New Exception(strMessage)
        End Try
        Return False
    End Function

    Public Function UpdateTrainingProject(ByVal LastProductionProjectId As Integer) As Boolean
        Return configClientDL.UpdateTrainingProject(LastProductionProjectId)
    End Function

    Public Function GetOptionType() As Integer
        Return configClientDL.GetOptionType
    End Function


    Public Function UpdateOptionTypeId() As Integer
        Return configClientDL.UpdateOptionTypeId()
    End Function
End Class
End Namespace
