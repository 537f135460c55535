Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' A session that holds variables (table SESSVARS_HDR); its variables are in SESSVARS_DET.
    ''' </summary>
    Public Class CLS_SESSVARS_HDR

        ''' <summary>
        ''' Used by Insert; the constructor and Delete name SESSVARS_HDR in their own SQL.
        ''' </summary>
        Private Const TableName As String = "SESSVARS_HDR"

        ''' <summary>
        ''' The session key, which is also the Session_Id of its variables in SESSVARS_DET.
        ''' </summary>
        Public Property Id As Integer
        Public Property Create_Date As Date
        Public Property Create_User As String
        Public Property Session_Status As Integer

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

        Public Sub New()
        End Sub

        ''' <summary>Loads the session; when there is none every property keeps its default.</summary>
        Public Sub New(Id As Integer)
            ' Inside the constructor the connection string cannot have been set yet, so the global
            ' one is used.
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM SESSVARS_HDR WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            Dim found = SQLFunctions.ToEntities(Of CLS_SESSVARS_HDR)(table).FirstOrDefault
            If found IsNot Nothing Then
                ' Me.Id is needed because the constructor's Id parameter hides the property.
                Me.Id = found.Id : Create_Date = found.Create_Date : Create_User = found.Create_User : Session_Status = found.Session_Status
            End If
        End Sub

        ''' <summary>Returns the new session Id.</summary>
        Public Function Insert() As Integer
            ' SQLFunctions treats Id as the generated key.
            Return SQLFunctions.Insert(TableName, Me, "Id", ConnectionString)
        End Function

        Public Function Delete() As Integer
            ' Removes only the header row; its variables in SESSVARS_DET are removed by
            ' CLS_SESSVARS_DET.ClearVariables with this Id.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM SESSVARS_HDR WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
        End Function

    End Class

End Namespace
