Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer

''' <summary>
''' Runs each test in its own temporary working directory, because published image and logo files
''' are written relative to it.
''' </summary>
Public Class ClientConfigurationTests
    Implements IDisposable

    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
    ''' <summary>
    ''' Captured before the constructor changes the process-wide working directory, so Dispose can
    ''' put it back.
    ''' </summary>
    Private ReadOnly PreviousDirectory As String = Environment.CurrentDirectory

    Public Sub New()
        Environment.CurrentDirectory = Folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = PreviousDirectory
        ' LoadFromDbMinetra is shared global state. Leaving it True would make later tests read
        ' configuration from the corporate database.
        [GLOBAL].LoadFromDbMinetra = False
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub ConfigIsInsertedThenUpdatedAndReadLocallyOrFromTheCorporateDatabase()
        Using db As New TestDatabase
            Dim config As New CLS_ClientConfiguration
            ' With no row yet, GetConfig returns Nothing rather than a default object.
            Assert.Null(config.GetConfig())
            Dim id = config.Save(New CLS_EstuderConfigurationInfo With {.SendStatistics = True, .ImageName = "Lorvavex.jpg"})
            Dim info = config.GetConfig()
            Assert.Equal(id, info.Id)
            info.SendStatistics = False
            ' Saving an object that carries an Id updates that row and returns the same Id instead
            ' of inserting a new one.
            Assert.Equal(id, config.Save(info))
            ' An empty argument finds the saved row, and an unmatched one returns Nothing.
            Assert.False(config.GetConfig("").SendStatistics)
            Assert.Null(config.GetConfig("nadie"))

            SqlHelper.CatalogFolder = Folder
            Dim corpFile = Path.Combine(Folder, "DbMinetra.db")
            ' The corporate database is a file in the same temporary folder, built from the same
            ' schema script. Its row carries a different image name, so the assertion below shows
            ' which database answered.
            SqlHelper.ExecuteNonQuery(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Schema.sql")), "Data Source=" & corpFile)
            SqlHelper.ExecuteNonQuery("INSERT INTO CONFIG99 (UserName, ImageName, SendStatistics) VALUES ('', 'corp.jpg', 1)", "Data Source=" & corpFile)
            [GLOBAL].CONFIG_CORP = New CLS_ConfigCorp("corp.xml") With {.DbMinetraServer = "servidor", .DbMinetraDataBase = "DbMinetra"}
            ' With the flag set, GetConfig reads the corporate row even though the local row still
            ' exists.
            [GLOBAL].LoadFromDbMinetra = True
            Assert.Equal("corp.jpg", config.GetConfig().ImageName)
        End Using
    End Sub

    <Fact>
    Public Sub BackgroundImageIsPublishedInstalledAndCleared()
        Using db As New TestDatabase
            Dim config As New CLS_ClientConfiguration
            ' Before any configuration row exists, installing image bytes throws instead of
            ' returning False.
            Assert.Throws(Of Exception)(Function() config.InstallBackgroundImage(New Byte() {1}, "x.png"))
            config.Save(New CLS_EstuderConfigurationInfo With {.SendStatistics = True})
            Dim published = config.GetPublishedImageName(config.GetConfig())
            ' With no image stored, the first call writes the default image into the working
            ' directory and returns its full path. The next call returns only the file name.
            Assert.Equal(Path.Combine(Folder, "Lorvavex.jpg"), published)
            Assert.True(File.Exists(published))
            Assert.Equal("Lorvavex.jpg", config.GetPublishedImageName(config.GetConfig()))
            Assert.False(config.InstallBackgroundImage(Path.Combine(Folder, "falta.png")))

            Dim source = Path.Combine(Folder, "fondo.png")
            File.WriteAllBytes(source, {7, 8, 9})
            Assert.True(config.InstallBackgroundImage(source))
            Assert.Equal({7, 8, 9}, config.GetConfig().Image)
            ' While a file image is installed, installing bytes under another name returns False.
            ' After ClearImage the same kind of call succeeds.
            Assert.False(config.InstallBackgroundImage(New Byte() {1}, "otro.png"))
            ' Deleting the source shows that publishing rebuilds the file at its original path
            ' from the stored bytes.
            File.Delete(source)
            Assert.Equal(Path.Combine(Folder, "fondo.png"), config.GetPublishedImageName(config.GetConfig()))
            Assert.Equal({7, 8, 9}, File.ReadAllBytes(source))

            config.ClearImage()
            ' ClearImage puts back the default image name and leaves the stored bytes empty.
            Assert.Equal("Lorvavex.jpg", config.GetConfig().ImageName)
            Assert.Empty(config.GetConfig().Image)
            Assert.True(config.InstallBackgroundImage(New Byte() {4}, "bytes.png"))
            Assert.Equal("bytes.png", config.GetConfig().ImageName)
        End Using
    End Sub

    <Fact>
    Public Sub LogoIsInstalledPublishedAndCleared()
        Using db As New TestDatabase
            Dim config As New CLS_ClientConfiguration
            config.Save(New CLS_EstuderConfigurationInfo With {.SendStatistics = True})
            Dim logo = Path.Combine(Folder, "logo.gif")
            File.WriteAllBytes(logo, {1, 2})
            Assert.True(config.InstallLogoImage(logo))
            Assert.Equal({1, 2}, config.GetLogoFileData())
            File.Delete(logo)
            ' As with the background image, the published logo is rewritten from the stored bytes
            ' at its original path.
            Assert.Equal(logo, config.GetPublishedLogoImageName(config.GetConfig()))
            Assert.Equal({1, 2}, File.ReadAllBytes(logo))
            Assert.False(config.InstallLogoImage(Path.Combine(Folder, "falta.gif")))
            config.ClearLogoImage()
            Assert.Equal("LorvavexLogo.gif", config.GetConfig().LogoFileName)
        End Using
    End Sub

    <Fact>
    Public Sub TrainingProjectAndOptionTypeCounterAreStored()
        Using db As New TestDatabase
            Dim config As New CLS_ClientConfiguration
            ' With no configuration row there is nothing to update, so the call returns False.
            Assert.False(config.UpdateTrainingProject(3))
            config.Save(New CLS_EstuderConfigurationInfo)
            Assert.True(config.UpdateTrainingProject(3))
            Assert.Equal(0, config.GetOptionType())
            ' The counter starts at 0, and each update increments it and returns the new value: 1,
            ' then 2, which GetOptionType then reads.
            Assert.Equal(1, config.UpdateOptionTypeId())
            Assert.Equal(2, config.UpdateOptionTypeId())
            Assert.Equal(2, config.GetOptionType())
        End Using
    End Sub

    <Fact>
    Public Sub OptionTypesAreSavedAndFound()
        Using db As New TestDatabase
            Dim types As New CLS_OptionType
            Dim id = types.Save(New CLS_OptionTypeInfo With {.OptionType = CLS_OptionTypeInfo.STR_TYPE_LIST, .Description = "Lista"})
            types.Save(New CLS_OptionTypeInfo With {.OptionType = "OPL", .Description = "Libro"})
            ' The list-type constant saved above is found by the code TASK.
            Assert.Equal(id, types.GetId("TASK"))
            ' An unknown code gives Id 0, and asking for Id 0 gives Nothing.
            Assert.Equal(0, types.GetId("XX"))
            Assert.Null(types.GetEntityObject(0))
            Dim info = types.GetEntityObject(id)
            info.Description = "Listas de tareas"
            Assert.Equal(id, types.Save(info))
            Assert.Equal("Listas de tareas", types.GetEntityObject("TASK").Description)
            ' There are still two rows, so saving the fetched object updated it rather than adding
            ' a third.
            Assert.Equal(2, types.GetOptionTypeTable().Rows.Count)
            Assert.Equal("OPL", types.FindBy(New CLS_OptionTypeInfo With {.Description = "Libro"}).Single.OptionType)
            Assert.Equal("aox1960341573", Assert.Throws(Of Exception)(Function() types.Save(Nothing)).Message)
        End Using
    End Sub

End Class
