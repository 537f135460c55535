' Stand-in for the vendor framework's user (LORVAVEX.PROCNASA.Classes.CLS_USUARIO): the signed-in user as
' the user administration (ABCP) stores it in the Estuder database.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Classes

    Public Class CLS_USUARIO : Inherits CLS_ELEMENTO
        Public Property ID As Integer
        Public Property Login As String
        Public Property Iniciales As String
        Public Property Nombre As String
        Public Property Codigo As String
        Public Property IdJefe As Integer
        Public Property Nivel As Integer
        Public Property Puesto As Integer
        Public Property PositionCode As String
        Public Property GroupId As Integer
        Public Property GroupCode As String

        ''' <summary>Reads the user with this login and its first active group; Nothing when absent.</summary>
        Public Shared Function GetUsuaurioByLogin_(Login As String) As CLS_USUARIO
            Dim table As DataTable = SqlHelper.ExecuteDatatable("SELECT u.Id, u.Login, u.Initials, u.Name, u.Code, u.ChiefId, u.Level, u.PositionId, " &
                "(SELECT MIN(g.GroupId) FROM RelGroupUser g WHERE g.UserId = u.Id AND g.Status = 1) AS GroupId FROM Users u WHERE u.Login = @Login",
                [GLOBAL].CONFIG.EstuderConnectionString, New SqlParameter("@Login", Login))
            If table.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = table.Rows(0)
            Dim groupId As Integer = If(row("GroupId") Is DBNull.Value, 0, CInt(row("GroupId")))
            Return New CLS_USUARIO With {.ID = CInt(row("Id")), .Login = row("Login").ToString, .Iniciales = row("Initials").ToString,
                .Nombre = row("Name").ToString, .Codigo = row("Code").ToString, .IdJefe = CInt(row("ChiefId")), .Nivel = CInt(row("Level")),
                .Puesto = CInt(row("PositionId")), .PositionCode = row("PositionId").ToString, .GroupId = groupId, .GroupCode = groupId.ToString}
        End Function
    End Class

End Namespace
