Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Form layouts: the rows of the Layout book's fixed header table. A user's layout is the one
    ''' that user registered (FC_USER_REGISTER, the signed-in user when it is written) with
    ''' IsDefault off; FE_LAST_MODIFIED tells when a layout last changed. A blank extra key and none
    ''' are the same.
    ''' </summary>
    Public Class CLS_eControlLayout_DAL

        Private Const Columns As String = "ID AS Id, Form AS FormName, LayoutName, ExtraKey, LayoutXml, IsDefault"
        Private Const Key As String = "WHERE Form = @FormName AND LayoutName = @LayoutName AND ISNULL(ExtraKey, '') = ISNULL(@ExtraKey, '') AND IsDefault = @IsDefault"
        Private Const UserKey As String = Key & " AND FC_USER_REGISTER = @UserLogin"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function Find(ByVal Where As String, ByVal ParamArray Parameters() As SqlParameter) As CLS_eControlLayout_Info
            Return SQLFunctions.ToEntities(Of CLS_eControlLayout_Info)(SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM Layout {1} ORDER BY ID", Columns, Where), ConnectionString, Parameters)).FirstOrDefault
        End Function

        Private Shared Function KeyValues(ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String, ByVal IsDefault As Boolean, Optional ByVal UserLogin As String = Nothing) As SqlParameter()
            Return {New SqlParameter("@FormName", FormName), New SqlParameter("@LayoutName", LayoutName), New SqlParameter("@ExtraKey", ExtraKey), New SqlParameter("@IsDefault", IsDefault), New SqlParameter("@UserLogin", UserLogin)}
        End Function

        ''' <summary>Nothing when there is no such layout.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_eControlLayout_Info
            Return Find("WHERE ID = @Id", New SqlParameter("@Id", Id))
        End Function

        ''' <summary>Nothing when the form has no default layout of that name.</summary>
        Public Function GetDefaultLayout(ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String) As CLS_eControlLayout_Info
            Return Find(Key, KeyValues(FormName, LayoutName, ExtraKey, True))
        End Function

        ''' <summary>Nothing when the user has no layout of that name for the form.</summary>
        Public Function GetUserLayout(ByVal UserLogin As String, ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String) As CLS_eControlLayout_Info
            Return Find(UserKey, KeyValues(FormName, LayoutName, ExtraKey, False, UserLogin))
        End Function

        Private Shared Function Values(ByVal Info As CLS_eControlLayout_Info) As SqlParameter()
            Return {New SqlParameter("@FormName", Info.FormName), New SqlParameter("@LayoutName", Info.LayoutName), New SqlParameter("@ExtraKey", Info.ExtraKey), New SqlParameter("@LayoutXml", Info.LayoutXml),
                New SqlParameter("@IsDefault", Info.IsDefault), New SqlParameter("@UserLogin", PROCNASA.GLOBAL.gUsuario.Login), New SqlParameter("@Id", Info.Id)}
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal Info As CLS_eControlLayout_Info) As Integer
            Info.Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO Layout (Form, LayoutName, ExtraKey, LayoutXml, IsDefault, FC_USER_REGISTER, FE_REGISTER, FE_LAST_MODIFIED) VALUES (@FormName, @LayoutName, @ExtraKey, @LayoutXml, @IsDefault, @UserLogin, GETDATE(), GETDATE()); SELECT SCOPE_IDENTITY()", ConnectionString, Values(Info)))
            Return Info.Id
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function Update(ByVal Info As CLS_eControlLayout_Info) As Integer
            Return SqlHelper.ExecuteNonQuery("UPDATE Layout SET Form = @FormName, LayoutName = @LayoutName, ExtraKey = @ExtraKey, LayoutXml = @LayoutXml, IsDefault = @IsDefault, FC_USER_LAST_MODIFIED = @UserLogin, FE_LAST_MODIFIED = GETDATE() WHERE ID = @Id", ConnectionString, Values(Info))
        End Function

        ''' <summary>When the default layout, or else the signed-in user's, last changed; Nothing when there is none.</summary>
        Public Function GetLayout_Fha_cambio(ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String, ByVal isDefault As Boolean) As Date
            Dim changed As Object = SqlHelper.ExecuteScalar("SELECT FE_LAST_MODIFIED FROM Layout " & If(isDefault, Key, UserKey), ConnectionString, KeyValues(FormName, LayoutName, ExtraKey, isDefault, PROCNASA.GLOBAL.gUsuario.Login))
            Return If(changed Is Nothing OrElse changed Is DBNull.Value, Nothing, CDate(changed))
        End Function

        ''' <summary>0 when there is none.</summary>
        Public Function GetDefaultLayoutId(ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String) As Integer
            Dim layout = GetDefaultLayout(FormName, LayoutName, ExtraKey)
            Return If(layout Is Nothing, 0, layout.Id)
        End Function

        ''' <summary>0 when there is none.</summary>
        Public Function GetUserLayoutId(ByVal UserLogin As String, ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String) As Integer
            Dim layout = GetUserLayout(UserLogin, FormName, LayoutName, ExtraKey)
            Return If(layout Is Nothing, 0, layout.Id)
        End Function

        ''' <summary>Removes the layout of that name for the form: the default and every user's.</summary>
        Public Sub DeleteLayoutForms(ByVal FormName As String, ByVal LayoutName As String, ByVal ExtraKey As String)
            SqlHelper.ExecuteNonQuery("DELETE FROM Layout WHERE Form = @FormName AND LayoutName = @LayoutName AND ISNULL(ExtraKey, '') = ISNULL(@ExtraKey, '')", ConnectionString, KeyValues(FormName, LayoutName, ExtraKey, False))
        End Sub

    End Class

End Namespace
