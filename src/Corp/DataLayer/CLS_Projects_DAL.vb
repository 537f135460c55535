Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Corp.DataLayer

    ''' <summary>
    ''' Projects of the corporate database (table t_Project).
    ''' </summary>
    Public Class CLS_Projects_DAL

        ''' <summary>The corporate database that GLOBAL.CONFIG_CORP names.</summary>
        Public Shared ReadOnly Property ConnectionString As String
            Get
                ' Rebuilt on every read from the current CONFIG_CORP, so changed corporate
                ' settings apply to the next query.
                Dim corp = PROCNASA.GLOBAL.CONFIG_CORP
                ' SqlConnectionStringBuilder quotes a value that contains separators such as ';',
                ' which plain concatenation would not.
                Return New SqlConnectionStringBuilder With {.DataSource = corp.DbMinetraServer, .InitialCatalog = corp.DbMinetraDataBase,
                                                            .UserID = corp.DbMinetraUser, .Password = corp.DbMinetraPassword}.ConnectionString
            End Get
        End Property

        Public Shared Function GetProjects() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT * FROM t_Project", ConnectionString)
        End Function

        Public Shared Function GetProject(Id As Integer) As DataTable
            ' Queries the corporate database; the overload below takes any connection string that
            ' reaches a t_Project table.
            Return GetProject(Id, ConnectionString)
        End Function

        Public Shared Function GetProject(Id As Integer, ConnectionString As String) As DataTable
            ' The table is empty when no project has that Id.
            Return SqlHelper.ExecuteDatatable("SELECT * FROM t_Project WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
        End Function

        Public Shared Function GetProjectsDbMinetra(SerialKey As String) As DataTable
            ' Returns every project whose LicenseSerial equals the key; several rows may match.
            Return SqlHelper.ExecuteDatatable("SELECT * FROM t_Project WHERE LicenseSerial = @SerialKey", ConnectionString, New SqlParameter("@SerialKey", SerialKey))
        End Function

        Public Shared Function GetProjectByClave(Clave As String) As DataTable
            ' Matches ProjectKey exactly; the table is empty when no project has that key.
            Return SqlHelper.ExecuteDatatable("SELECT * FROM t_Project WHERE ProjectKey = @Clave", ConnectionString, New SqlParameter("@Clave", Clave))
        End Function

    End Class

End Namespace
