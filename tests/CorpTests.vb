Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Corp.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Corp.DataLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes

''' <summary>
''' Corporate projects, users and groups on a corporate database made from the schema, and how the
''' library finds that database.
''' </summary>
Public Class CorpTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder for each test instance. It serves as SqlHelper.CatalogFolder while the test
    ''' runs, and Dispose deletes it with its contents.
    ''' </summary>
    Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), "lmc-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly mPreviousFolder As String = SqlHelper.CatalogFolder
    ''' <summary>
    ''' CatalogFolder and CONFIG_CORP are shared statics, captured here so Dispose restores them for
    ''' other tests.
    ''' </summary>
    Private ReadOnly mPreviousCorp As CLS_ConfigCorp = [GLOBAL].CONFIG_CORP

    ''' <summary>Configures the corporate database (a catalog on a SQL Server-style string) and creates it.</summary>
    Public Sub New()
        Directory.CreateDirectory(mFolder)
        SqlHelper.CatalogFolder = mFolder
        [GLOBAL].CONFIG_CORP = New CLS_ConfigCorp("unused") With {.DbMinetraServer = "corp", .DbMinetraUser = "sa", .DbMinetraPassword = "secret", .DbMinetraDataBase = "DbMinetra"}
        ' The schema runs after the catalog folder and configuration are set, and through the
        ' library's own connection string. It therefore lands in the database the library opens.
        SqlHelper.ExecuteNonQuery(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Schema.sql")), CLS_Projects_DAL.ConnectionString)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [GLOBAL].CONFIG_CORP = mPreviousCorp
        SqlHelper.CatalogFolder = mPreviousFolder
        Directory.Delete(mFolder, True)
    End Sub

    Private Shared Sub Insert(Sql As String, ParamArray Values() As Object)
        ' Values become parameters @p0, @p1 and so on in argument order, matching the
        ' placeholders; six values fill @p0 to @p5.
        SqlHelper.ExecuteNonQuery(Sql, CLS_Projects_DAL.ConnectionString, Values.Select(Function(v, i) New SqlParameter("@p" & i, v)).ToArray())
    End Sub

    Private Shared Sub InsertProject(Key As String, Serial As String, Server As String)
        ' Server, user and password are stored encrypted. The database name stays plain text: the
        ' key with a fixed prefix.
        Insert("INSERT INTO t_Project (ProjectKey, LicenseSerial, EstuderServer, EstuderUser, EstuderPassword, EstuderDatabase) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
               Key, Serial, CLS_Encryption.Encrypt(Server), CLS_Encryption.Encrypt("sa"), CLS_Encryption.Encrypt("pwd"), "Estuder" & Key)
    End Sub

    <Fact>
    Public Sub ProjectsComeBackWithTheirConnectionDataDecrypted()
        InsertProject("P1", "SERIAL-A", "server1")
        InsertProject("P2", "SERIAL-B", "server2")

        Dim projects = CLS_Projects_BAL.GetProjects()
        ' Projects come back in insertion order with server, user and password decrypted.
        Assert.Equal({"P1|server1|sa|pwd|EstuderP1", "P2|server2|sa|pwd|EstuderP2"},
                     projects.Select(Function(p) String.Join("|", p.ProjectKey, p.EstuderServer, p.EstuderUser, p.EstuderPassword, p.EstuderDatabase)))
        Dim second = projects(1)
        Assert.Equal("server2", CLS_Projects_BAL.GetProject(second.Id).EstuderServer)
        Assert.Equal("P2", CLS_Projects_BAL.GetProjectsDbMinetra("SERIAL-B").Single().ProjectKey)
        ' An unknown serial gives Nothing, not an empty sequence, and an unknown Id likewise gives
        ' Nothing.
        Assert.Null(CLS_Projects_BAL.GetProjectsDbMinetra("SERIAL-C"))
        Assert.Null(CLS_Projects_BAL.GetProject(99))
        ' By key the raw row comes back, still encrypted.
        Dim row As DataRow = CLS_Projects_BAL.GetProjectByClave("P1").Rows(0)
        Assert.Equal("server1", CLS_Encryption.Decrypt(row("EstuderServer").ToString()))
        Assert.NotEqual("server1", row("EstuderServer"))
        ' With its own connection string the lookup needs no corporate configuration.
        Dim connection As String = CLS_Projects_DAL.ConnectionString
        [GLOBAL].CONFIG_CORP = Nothing
        Assert.Equal("P2", CLS_Projects_BAL.GetProject(second.Id, connection).ProjectKey)
    End Sub

    <Fact>
    Public Sub CorporateDatabaseComesFromTheConfigurationOrItsFileOrTheWebService()
        ' With CONFIG_CORP set, the check succeeds without reading a file or calling the web
        ' service.
        Assert.True(CLS_MinetraCorpWebService_BAL.HasConnectionDbMinetra())

        ' Not configured: the configuration file (its name a hidden string) is read.
        Dim saved As New CLS_ConfigCorp(ea.aox(1960344413)) With {.DbMinetraServer = "corp", .DbMinetraDataBase = "DbMinetra"}
        ' The schema is loaded before Save writes the file that the next lookup falls back on.
        saved.LoadXMLSchema()
        saved.Save()
        Try
            [GLOBAL].CONFIG_CORP = Nothing
            Assert.True(CLS_MinetraCorpWebService_BAL.HasConnectionDbMinetra())
            ' The check fills the global configuration from the file, so its values can be read
            ' back afterwards.
            Assert.Equal("DbMinetra", [GLOBAL].CONFIG_CORP.DbMinetraDataBase)
            Assert.Equal("corp", [GLOBAL].CONFIG_CORP.DbMinetraServer)
        Finally
            ' Deleted in Finally so the next step has no file to fall back on, even if an
            ' assertion fails.
            File.Delete(saved.FileName)
        End Try

        ' Neither: the web service is asked, and the call stops at its hidden address.
        [GLOBAL].CONFIG_CORP = Nothing
        Assert.Equal(ea.aox(1960344112), Assert.Throws(Of Exception)(Function() CLS_MinetraCorpWebService_BAL.HasConnectionDbMinetra()).Message)
        ' Cleared again so GetProjects starts unconfigured, whatever the failed check left behind.
        [GLOBAL].CONFIG_CORP = Nothing
        Assert.Equal(ea.aox(1960333907), Assert.Throws(Of Exception)(Function() CLS_Projects_BAL.GetProjects()).Message)
    End Sub

    <Fact>
    Public Sub UsersAndGroupsAreLookedUp()
        Insert("INSERT INTO T_GROUP (Code, Name) VALUES (@p0, @p1)", "ADM", "Administradores")
        Insert("INSERT INTO T_USER (Login, Iniciales, GroupCode) VALUES (@p0, @p1, @p2)", "ana", "AM", "ADM")
        Insert("INSERT INTO T_USER (Login, Iniciales, GroupCode) VALUES (@p0, @p1, @p2)", "luis", "LP", "VEN")
        Insert("INSERT INTO T_USER (Login, Iniciales, GroupCode) VALUES (@p0, @p1, @p2)", "eva", "ER", "ADM")

        Assert.Equal(3, CLS_User_BAL.GetAllUsers().Rows.Count)
        ' Login lookup ignores case: an upper-case query finds the lower-case login. The result
        ' needs a cast to CLS_USUARIO.
        Assert.Equal("ana", CType(CLS_User_BAL.GetUserByLogin("ANA"), CLS_USUARIO).Login)
        Assert.Equal("luis", CType(CLS_User_BAL.GetUserByInitials("LP"), CLS_USUARIO).Login)
        Assert.Null(CLS_User_BAL.GetUserByLogin("nadie"))
        ' Users of a group come back in insertion order. A user whose group code has no T_GROUP
        ' row still counts in GetAllUsers.
        Assert.Equal({"ana", "eva"}, CLS_User_BAL.GetUsersByGroup("ADM").Select(Function(u) u.Login))
        Assert.Equal("Administradores", CLS_Group_BAL.GetGroupByCode("ADM").Name)
        Assert.Null(CLS_Group_BAL.GetGroupByCode("XYZ"))
    End Sub

End Class
