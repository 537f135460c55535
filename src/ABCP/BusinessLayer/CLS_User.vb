' Wraps a data-layer CLS_User object and forwards lookups, searches and help-table queries to it,
' adding validation and group-membership handling when saving. Save first calls
' ConfigurationIsValid, which throws on bad input. It then inserts when Id is 0 and writes each
' MemberOf record with the new Id through a separate CLS_RelGroupUser data object on the same
' connection string, or updates otherwise. CreateAdminUser finds a user by initials through
' GetUser and FindBy, builds a default record when none exists or only replaces the password, and
' then goes through Save.
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer

Namespace ABCP.BusinessLayer

''' <summary>
''' Proporciona las herramientas para persistencia de la entidad User
''' </summary>
Public Class CLS_User
    ''' <summary>
    ''' Sole state of the class; the ConnectionString property reads and writes through it, so
    ''' membership data objects created later receive whatever was set here.
    ''' </summary>
    Private ReadOnly DataAccess As LORVAVEX.MINETRA.CoreFoundation.ABCP.DataLayer.CLS_User
#Region "Propiedades"
    Public Property ConnectionString() As String
        Get
            Return DataAccess.ConnectionString
        End Get
        Set(ByVal value As String)
            DataAccess.ConnectionString = value
        End Set
    End Property
#End Region
#Region "Constructores"
    ''' <summary>
    ''' The connection string can still be supplied afterwards through the ConnectionString
    ''' property.
    ''' </summary>
    Public Sub New()
        'Inicialización predeterminada
        DataAccess = New LORVAVEX.MINETRA.CoreFoundation.ABCP.DataLayer.CLS_User
    End Sub
    Public Sub New(ByVal ConnectionString As String)
        DataAccess = New LORVAVEX.MINETRA.CoreFoundation.ABCP.DataLayer.CLS_User(ConnectionString)
    End Sub
#End Region
#Region "Acceso"
    Public Function GetEntityObject(ByVal UserName As String) As CLS_UserInfo
        Return Me.DataAccess.GetEntityObject(UserName)
    End Function
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_UserInfo
        Return DataAccess.GetEntityObject(Id)
    End Function
    ''' <summary>
    ''' Returns the Id produced by Insert for a new user, or the user's existing Id after an update.
    ''' </summary>
    Public Function Save(ByVal UserInfo As CLS_UserInfo) As Integer

        Dim CurrentId As Integer
        Dim ReturnValue As Integer
        Dim rec As CLS_RelGroupUserInfo
        Dim membershipData As CLS_RelGroupUser

        If Me.ConfigurationIsValid(UserInfo) Then
            ' Id 0 marks a new record; any other value, negatives included, is sent to Update.
            If UserInfo.Id = 0 Then
                CurrentId = 0
                ' Salvar el elemento
                CurrentId = DataAccess.Insert(UserInfo)
                ' Tratar con los grupos
                If (UserInfo.MemberOf IsNot Nothing) Then
                    ' Memberships are written only on insert; on the update path MemberOf is not
                    ' touched by this method.
                    If UserInfo.MemberOf.Count > 0 Then
                        ' Registrar los grupos a los que pertenece
                        membershipData = New LORVAVEX.MINETRA.CoreFoundation.ABCP.DataLayer.CLS_RelGroupUser(Me.ConnectionString)
                        For Each rec In UserInfo.MemberOf
                            ' Each membership record is changed in place to carry the new key,
                            ' e.g. Insert returns 42, so every rec.UserId becomes 42 before its
                            ' own insert.
                            rec.UserId = CurrentId
                            membershipData.Insert(rec)
                        Next
                    End If
                End If
                ReturnValue = CurrentId
            Else
                DataAccess.Update(UserInfo)
                ReturnValue = UserInfo.Id
            End If
        End If
        Return ReturnValue
    End Function
#End Region
#Region "Configuración"
    ''' <summary>
    ''' Checks run in the order instance, Initials, Login, and the first failure throws, so the
    ''' method never returns False; Nothing and empty strings are both rejected.
    ''' </summary>
    Public Function ConfigurationIsValid(ByVal UserInfo As CLS_UserInfo) As Boolean
        ' Verificar que la instancia no es nula
        If UserInfo Is Nothing Then
            Throw New Exception("La instancia de la configuración es nula")
        End If
        If String.IsNullOrEmpty(UserInfo.Initials) Then
            Throw New Exception("Debe proporcionar las iniciales del usuario")
        End If
        If String.IsNullOrEmpty(UserInfo.Login) Then
            Throw New Exception("Debe proporcionar el login del usuario")
        End If
        Return True
    End Function
#End Region
#Region "Ayuda"
    ''' <summary>
    ''' Obtiene una tabla de ayuda para seleccionar a la entidad
    ''' </summary>
    Public Function GetSimpleHelpTable() As Data.DataTable
        Return Me.DataAccess.GetSimpleHelpTable()
    End Function
#End Region
#Region "Grupos de Usuarios"
    ''' <summary>
    ''' Obtiene los grupos en los cuales esta inscrito un usuario
    ''' </summary>
    Public Function GetGroupsForUser(ByVal UserId As Integer) As List(Of CLS_RelGroupUserInfo)
        ' Example record limiting the membership search to this user and to the Active status.
        Dim Example As New CLS_RelGroupUserInfo With {.UserId = UserId, .Status = CLS_RelGroupUserInfo.eStatus.Active}
        ' This local shadows the DataAccess field, and a new membership data object is built on
        ' each call from the field's connection string.
        Dim DataAccess As New LORVAVEX.MINETRA.CoreFoundation.ABCP.DataLayer.CLS_RelGroupUser(Me.ConnectionString)
        Return DataAccess.FindBy(Example)
    End Function
#End Region
#Region "Busquedas"
    Public Function FindBy(ByVal UserInfo As CLS_UserInfo) As List(Of CLS_UserInfo)
        Return Me.DataAccess.FindBy(UserInfo)
    End Function

#End Region
#Region "Crear Usuario"
    Public Function CreateAdminUser(ByVal Name As String, _
                                    ByVal Initials As String, _
                                    ByVal Email As String, _
                                    ByVal UserName As String, _
                                    ByVal Password As String) As Integer
        Dim UserInfo As CLS_UserInfo

        ' The existing user is matched by Initials, not by UserName.
        UserInfo = Me.GetUser(Initials)

        If UserInfo Is Nothing Then
            UserInfo = New CLS_UserInfo
            UserInfo.ChiefId = 1
            UserInfo.Code = String.Empty
            UserInfo.Days = "lunes,martes,miércoles,jueves,viernes"
            UserInfo.Email = Email
            UserInfo.FinalDay = 31
            ' Hours are built on today's date, giving a window from 00:00:00 to 23:59:59.
            UserInfo.FinalHour = New DateTime(Now.Year, Now.Month, Now.Day, 23, 59, 59)
            UserInfo.InitialDay = 1
            UserInfo.InitialHour = New DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 0)
            UserInfo.Initials = Initials
            UserInfo.Level = 1
            UserInfo.Login = UserName
            UserInfo.MemberOf = New List(Of CLS_RelGroupUserInfo)
            ' One active membership in group 1 is attached, which Save inserts only because the
            ' new record has Id 0.
            UserInfo.MemberOf.Add(New CLS_RelGroupUserInfo _
                                     With {.CreateDate = Now(), _
                                           .CreateUser = 1, _
                                           .GroupId = 1,
                                           .Status = CLS_RelGroupUserInfo.eStatus.Active})

            UserInfo.Name = Name
            UserInfo.Password = Password
            UserInfo.PositionId = 1
            UserInfo.UseMail = True
        Else
            ' For a found user every other field is kept, and Save updates it if its Id is not 0.
            UserInfo.Password = Password
        End If

        Return Me.Save(UserInfo)
    End Function

    Public Function GetUser(ByVal Initials As String) As CLS_UserInfo
        Dim Example As CLS_UserInfo
        Dim List As List(Of CLS_UserInfo)
        Example = New CLS_UserInfo With {.Initials = Initials}
        List = Me.FindBy(Example)
        ' Returns Nothing for a null or empty result; with several matches only the first is used.
        If (List IsNot Nothing) AndAlso (List.Count > 0) Then
            Return List(0)
        Else
            Return Nothing
        End If
    End Function
#End Region
End Class
End Namespace
