Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Policy configurations (table PolicyConfig). A configuration whose Id was negated is deleted:
    ''' the lookups leave it out, and Update finds its row by the Id's absolute value.
    ''' </summary>
    Public Class CLS_PolicyDAL

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function Read(ByVal Sql As String, ByVal ParamArray Parameters() As SqlParameter) As List(Of CLS_PolicyConfigInfo)
            Return SQLFunctions.ToEntities(Of CLS_PolicyConfigInfo)(SqlHelper.ExecuteDatatable(Sql, ConnectionString, Parameters))
        End Function

        Public Function GetAllConfigurations() As List(Of CLS_PolicyConfigInfo)
            Return Read("SELECT * FROM PolicyConfig WHERE Id > 0 ORDER BY Code")
        End Function

        ''' <summary>Nothing when there is no such configuration.</summary>
        Public Function GetPolicyInfo(ByVal ConfigId As Integer) As CLS_PolicyConfigInfo
            Return Read("SELECT * FROM PolicyConfig WHERE Id = @Id AND Id > 0", New SqlParameter("@Id", ConfigId)).FirstOrDefault
        End Function

        ''' <summary>Nothing when no configuration has that code.</summary>
        Public Function GetPolicyInfo(ByVal Code As String) As CLS_PolicyConfigInfo
            Return Read("SELECT * FROM PolicyConfig WHERE Code = @Code AND Id > 0", New SqlParameter("@Code", Code)).FirstOrDefault
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Id, Code, Descripcion, Libro FROM PolicyConfig WHERE Id > 0 ORDER BY Code", ConnectionString)
        End Function

        ''' <summary>Returns the new Id, the next after the highest one used.</summary>
        Public Function Insert(ByVal Info As CLS_PolicyConfigInfo) As Integer
            Dim id As Integer = CInt(SqlHelper.ExecuteScalar("SELECT ISNULL(MAX(ABS(Id)), 0) + 1 FROM PolicyConfig", ConnectionString))
            SqlHelper.ExecuteNonQuery("INSERT INTO PolicyConfig (Id, Code, Libro, Descripcion) VALUES (@Id, @Code, @Libro, @Descripcion)", ConnectionString, Parameters(id, Info))
            Return id
        End Function

        ''' <summary>Returns the rows updated.</summary>
        Public Function Update(ByVal Info As CLS_PolicyConfigInfo) As Integer
            Return SqlHelper.ExecuteNonQuery("UPDATE PolicyConfig SET Id = @Id, Code = @Code, Libro = @Libro, Descripcion = @Descripcion WHERE ABS(Id) = ABS(@Id)", ConnectionString, Parameters(Info.Id, Info))
        End Function

        Private Shared Function Parameters(ByVal Id As Integer, ByVal Info As CLS_PolicyConfigInfo) As SqlParameter()
            Return {New SqlParameter("@Id", Id), New SqlParameter("@Code", Info.Code), New SqlParameter("@Libro", Info.Libro), New SqlParameter("@Descripcion", Info.Descripcion)}
        End Function

        ''' <summary>
        ''' The documents of the configuration's book grouped by its group field: each value of
        ''' the field (Grupo) with how many rows hold it (Documentos).
        ''' </summary>
        Public Function GetGroupHelpDocuments(ByVal PolicyConfig As CLS_PolicyConfigInfo, ByVal Fields As List(Of CLS_PolicyFieldConfigInfo)) As DataTable
            Dim table As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(PolicyConfig.Libro)
            Dim group As String = Fields.First(Function(f) f.IsGroup).Campo
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT [{1}] AS Grupo, COUNT(*) AS Documentos FROM [{0}] GROUP BY [{1}] ORDER BY [{1}]", table, group), ConnectionString)
        End Function

    End Class

End Namespace
