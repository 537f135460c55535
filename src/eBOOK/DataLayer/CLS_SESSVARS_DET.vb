Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' One variable of a session (table SESSVARS_DET), keyed by Session_Id and Var_Name.
    ''' </summary>
    Public Class CLS_SESSVARS_DET

        ''' <summary>
        ''' Together with Var_Name this is the key that Update matches on.
        ''' </summary>
        Public Property Session_Id As Integer
        Public Property Var_Name As String
        Public Property Var_Value As String

        Private mConnectionString As String

        ''' <summary>
        ''' Falls back to the global system connection string when not set.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Loads the variable; when it is not stored, Session_Id stays 0.</summary>
        Public Sub New(SessionId As Integer, VarName As String)
            ' Because this runs inside the constructor, ConnectionString cannot have been set yet,
            ' so the query always uses the global system connection string.
            Dim table = SqlHelper.ExecuteDatatable("SELECT Session_Id, Var_Name, Var_Value FROM SESSVARS_DET WHERE Session_Id = @Session_Id AND Var_Name = @Var_Name", ConnectionString,
                New SqlParameter("@Session_Id", SessionId), New SqlParameter("@Var_Name", VarName))
            ' With no row, Session_Id stays 0 and Var_Name stays Nothing, so both must be set
            ' before Insert can store a new variable.
            If table.Rows.Count > 0 Then
                Session_Id = CInt(table.Rows(0)("Session_Id"))
                Var_Name = table.Rows(0)("Var_Name").ToString
                ' A NULL Var_Value becomes Nothing rather than an empty string.
                Var_Value = If(table.Rows(0)("Var_Value") Is DBNull.Value, Nothing, table.Rows(0)("Var_Value").ToString)
            End If
        End Sub

        ''' <summary>
        ''' Builds new parameters from the current property values on each call; Insert and Update
        ''' share them, so the names must match both SQL texts.
        ''' </summary>
        Private Function Parameters() As SqlParameter()
            Return {New SqlParameter("@Session_Id", Session_Id), New SqlParameter("@Var_Name", Var_Name), New SqlParameter("@Var_Value", Var_Value)}
        End Function

        Public Function Insert() As Integer
            ' Returns the rows added.
            Return SqlHelper.ExecuteNonQuery("INSERT INTO SESSVARS_DET (Session_Id, Var_Name, Var_Value) VALUES (@Session_Id, @Var_Name, @Var_Value)", ConnectionString, Parameters)
        End Function

        Public Function Update() As Integer
            ' Only Var_Value changes; the result is 0 when the variable is not stored, in which
            ' case Insert is needed.
            Return SqlHelper.ExecuteNonQuery("UPDATE SESSVARS_DET SET Var_Value = @Var_Value WHERE Session_Id = @Session_Id AND Var_Name = @Var_Name", ConnectionString, Parameters)
        End Function

        ''' <summary>Removes every variable of the session.</summary>
        Public Shared Function ClearVariables(SessionId As Integer) As Integer
            ' Because the method is Shared, it always uses the global system connection string and
            ' never an instance's ConnectionString.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM SESSVARS_DET WHERE Session_Id = @Session_Id", PROCNASA.GLOBAL.CONFIG.SystemConnectionString,
                New SqlParameter("@Session_Id", SessionId))
        End Function

    End Class

End Namespace
