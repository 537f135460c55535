Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.PROCNASA.Classes

Public Class UserAdministrationTests

    <Fact>
    Public Sub AdminUserIsCreatedThenGetsANewPasswordAndCanSignIn()
        ' Constructing the database also sets the global connection strings that the parameterless
        ' CLS_User below relies on.
        Using db As New TestDatabase
            Dim users As New CLS_User
            Dim id = users.CreateAdminUser("Administrador", "ADM", "adm@example.com", "admin", "uno")
            Assert.True(id > 0)
            ' A second admin creation is expected to return the existing id rather than insert,
            ' and stored.Password shows it replaced the password while keeping the first name.
            Assert.Equal(id, users.CreateAdminUser("Otro", "ADM", "x", "otro", "dos"))
            Dim stored = users.GetEntityObject("admin")
            Assert.Equal("dos", stored.Password)
            Assert.Equal("Administrador", stored.Name)
            ' The test expects a new admin to default to the five weekdays, Monday to Friday.
            Assert.Equal("lunes,martes,miércoles,jueves,viernes", users.GetEntityObject(id).Days)
            ' Lookups by id 0 or by a null login are expected to return Nothing rather than throw.
            Assert.Null(users.GetEntityObject(0))
            Assert.Null(users.GetEntityObject(CStr(Nothing)))
            Assert.Single(users.GetGroupsForUser(id))
            ' Loads the signed-in user into the global, as a login would, then checks the admin
            ' landed in group 1.
            [GLOBAL].gUsuario = CLS_USUARIO.GetUsuaurioByLogin_("admin")
            Assert.Equal("ADM", [GLOBAL].gUsuario.Iniciales)
            Assert.Equal(id, [GLOBAL].gUsuario.ID)
            Assert.Equal(1, [GLOBAL].gUsuario.GroupId)
            Assert.Null(CLS_USUARIO.GetUsuaurioByLogin_("nadie"))
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesMembershipsOnInsertAndFindsUsers()
        Using db As New TestDatabase
            Dim users As New CLS_User(db.ConnectionString)
            ' One active and one inactive membership: the check below expects only group 2 to be
            ' written on insert.
            Dim info As New CLS_UserInfo With {.Initials = "JP", .Login = "juan", .Name = "Juan", .MemberOf = New List(Of CLS_RelGroupUserInfo) From {
                New CLS_RelGroupUserInfo With {.GroupId = 2, .Status = CLS_RelGroupUserInfo.eStatus.Active},
                New CLS_RelGroupUserInfo With {.GroupId = 3, .Status = CLS_RelGroupUserInfo.eStatus.Inactive}}}
            Dim id = users.Save(info)
            Assert.Equal({2}, users.GetGroupsForUser(id).Select(Function(g) g.GroupId))
            ' With Id set, Save updates the existing row and returns the same id.
            info.Id = id
            info.Name = "Juan Pérez"
            Assert.Equal(id, users.Save(info))
            ' GetUser finds the user by initials.
            Assert.Equal("Juan Pérez", users.GetUser("JP").Name)
            Assert.Null(users.GetUser("XX"))
            ' "JUAN" matching "juan" shows FindBy compares logins without regard to case.
            Assert.Single(users.FindBy(New CLS_UserInfo With {.Login = "JUAN"}))
            Assert.Equal("juan", users.GetSimpleHelpTable().Rows(0)("Login"))
        End Using
    End Sub

    <Fact>
    Public Sub SaveRejectsIncompleteUsers()
        ' No TestDatabase here, so these validation errors must be raised before any database
        ' access.
        Dim users As New CLS_User
        Assert.Equal("La instancia de la configuración es nula", Assert.Throws(Of Exception)(Function() users.Save(Nothing)).Message)
        ' Each case omits one required field, showing which message applies.
        Assert.Equal("Debe proporcionar las iniciales del usuario", Assert.Throws(Of Exception)(Function() users.Save(New CLS_UserInfo With {.Login = "a"})).Message)
        Assert.Equal("Debe proporcionar el login del usuario", Assert.Throws(Of Exception)(Function() users.Save(New CLS_UserInfo With {.Initials = "A"})).Message)
    End Sub

End Class
