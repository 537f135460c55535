Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' A header/detail import (table HEADERDETAIL_IMPORT, relations in
    ''' HEADERDETAIL_IMPORT_FIELDCONFIG): the rows of an import book become documents of a header
    ''' book, one per value of the SRC fields, and rows of a detail book linked to them.
    ''' </summary>
    Public Class CLS_HEADERDETAIL_IMPORT

        Private Const TableName As String = "HEADERDETAIL_IMPORT"
        Private Const FieldTable As String = "HEADERDETAIL_IMPORT_FIELDCONFIG"

        Private mConnectionString As String

        Public Property Id As Integer
        Public Property HeaderBook As Integer
        Public Property DetailBook As Integer
        Public Property ImportBook As Integer
        Public Property Deleted As Boolean
        Public Property FieldConfig As List(Of CLS_HeaderDetailImportFieldConfiguration)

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

        ''' <summary>Loads the import with its relations; Id stays 0 when there is none (or it is deleted).</summary>
        Public Sub New(ByVal ConfigId As Integer)
            Dim found As CLS_HEADERDETAIL_IMPORT = FindBy(New CLS_HEADERDETAIL_IMPORT With {.Id = ConfigId}).FirstOrDefault(Function(c) c.Id = ConfigId)
            If found IsNot Nothing Then
                Id = found.Id : HeaderBook = found.HeaderBook : DetailBook = found.DetailBook : ImportBook = found.ImportBook : FieldConfig = found.FieldConfig
            End If
        End Sub

        ''' <summary>Adds the import and its relations; returns the new Id.</summary>
        Public Function Insert() As Integer
            SQLFunctions.Insert(TableName, Me, "Id", ConnectionString)
            SaveFieldConfig()
            Return Id
        End Function

        ''' <summary>Rewrites the import and replaces its relations; returns the rows updated.</summary>
        Public Function Update() As Integer
            Update = SQLFunctions.Update(TableName, Me, "Id", ConnectionString)
            SaveFieldConfig()
        End Function

        Private Sub SaveFieldConfig()
            SqlHelper.ExecuteNonQuery("DELETE FROM HEADERDETAIL_IMPORT_FIELDCONFIG WHERE ConfigId = @ConfigId", ConnectionString, New SqlParameter("@ConfigId", Id))
            For Each field As CLS_HeaderDetailImportFieldConfiguration In If(FieldConfig, New List(Of CLS_HeaderDetailImportFieldConfiguration))
                SqlHelper.ExecuteNonQuery("INSERT INTO HEADERDETAIL_IMPORT_FIELDCONFIG (ConfigId, ConfigType, SourceField, TargetField) VALUES (@ConfigId, @ConfigType, @SourceField, @TargetField)", ConnectionString,
                                          New SqlParameter("@ConfigId", Id), New SqlParameter("@ConfigType", field.ConfigType), New SqlParameter("@SourceField", field.SourceField), New SqlParameter("@TargetField", field.TargetField))
            Next
        End Sub

        ''' <summary>Marks the import deleted; no lookup finds it any more. Returns the rows updated.</summary>
        Public Function DeleteLogic() As Integer
            Return SqlHelper.ExecuteNonQuery("UPDATE HEADERDETAIL_IMPORT SET Deleted = 1 WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
        End Function

        ''' <summary>Query by example over the imports not deleted, each with its relations.</summary>
        Public Shared Function FindBy(ByVal Filter As CLS_HEADERDETAIL_IMPORT) As List(Of CLS_HEADERDETAIL_IMPORT)
            Dim found As List(Of CLS_HEADERDETAIL_IMPORT) = SQLFunctions.FindBy(TableName, Filter, Filter.ConnectionString).Where(Function(c) Not c.Deleted).ToList
            For Each config As CLS_HEADERDETAIL_IMPORT In found
                config.ConnectionString = Filter.ConnectionString
                config.FieldConfig = SQLFunctions.ToEntities(Of CLS_HeaderDetailImportFieldConfiguration)(SqlHelper.ExecuteDatatable("SELECT * FROM HEADERDETAIL_IMPORT_FIELDCONFIG WHERE ConfigId = @ConfigId ORDER BY Id", Filter.ConnectionString, New SqlParameter("@ConfigId", config.Id)))
            Next
            Return found
        End Function

        ''' <summary>The imports not deleted, with the names of their three books.</summary>
        Public Shared Function GetSimpleReportTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT i.Id, h.Name AS HeaderBook, d.Name AS DetailBook, s.Name AS ImportBook FROM HEADERDETAIL_IMPORT i " &
                                              "LEFT JOIN CONF_BLOQ h ON h.Id = i.HeaderBook LEFT JOIN CONF_BLOQ d ON d.Id = i.DetailBook LEFT JOIN CONF_BLOQ s ON s.Id = i.ImportBook " &
                                              "WHERE i.Deleted = 0 ORDER BY i.Id", New CLS_HEADERDETAIL_IMPORT().ConnectionString)
        End Function

        ''' <summary>
        ''' Imports the rows of the import book's table (emptying the header and detail books'
        ''' tables first when asked): each row goes to the header whose SRC fields hold its values,
        ''' added with its SRC and HFR fields when there is none, and becomes a row of the detail
        ''' book with its DFR fields, linked to that header by cve_doc. Returns the rows imported.
        ''' </summary>
        Public Function UpdateBook(ByVal TruncateBookTables As Boolean) As Integer
            Dim books As New CLS_Conf_Bloq With {.ConnectionString = ConnectionString}
            Dim headerTable As String = books.GetBook(HeaderBook).HeaderTableName
            Dim detailTable As String = books.GetBook(DetailBook).HeaderTableName
            Dim source As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] ORDER BY ID", books.GetBook(ImportBook).HeaderTableName), ConnectionString)
            If TruncateBookTables Then
                SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM [{0}]", detailTable), ConnectionString)
                SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM [{0}]", headerTable), ConnectionString)
            End If
            Dim keys As List(Of CLS_HeaderDetailImportFieldConfiguration) = Relations("SRC")
            Dim where As String = String.Join(" AND ", keys.Select(Function(k, i) String.Format("[{0}] = @p{1}", k.TargetField, i)))
            For Each row As DataRow In source.Rows
                Dim headerId As Object = SqlHelper.ExecuteScalar(String.Format("SELECT MIN(ID) FROM [{0}] WHERE {1}", headerTable, where), ConnectionString, Values(keys, row))
                If headerId Is Nothing OrElse IsDBNull(headerId) Then headerId = InsertRow(headerTable, keys.Concat(Relations("HFR")).ToList, row, New List(Of SqlParameter))
                InsertRow(detailTable, Relations("DFR"), row, New List(Of SqlParameter) From {New SqlParameter("@cve_doc", headerId)})
            Next
            Return source.Rows.Count
        End Function

        Private Function Relations(ByVal ConfigType As String) As List(Of CLS_HeaderDetailImportFieldConfiguration)
            Return FieldConfig.Where(Function(f) f.ConfigType.Trim.ToUpper = ConfigType).ToList
        End Function

        Private Shared Function Values(ByVal Fields As List(Of CLS_HeaderDetailImportFieldConfiguration), ByVal Row As DataRow) As SqlParameter()
            Return Fields.Select(Function(f, i) New SqlParameter("@p" & i, Row(f.SourceField))).ToArray
        End Function

        ''' <summary>Adds a row with the targets of the relations (each once) and the given columns; returns its ID.</summary>
        Private Function InsertRow(ByVal Table As String, ByVal Fields As List(Of CLS_HeaderDetailImportFieldConfiguration), ByVal Row As DataRow, ByVal Parameters As List(Of SqlParameter)) As Integer
            Dim columns As List(Of String) = Parameters.Select(Function(p) p.ParameterName.TrimStart("@"c)).ToList
            For Each field In Fields.GroupBy(Function(f) f.TargetField, StringComparer.OrdinalIgnoreCase).Select(Function(g) g.First)
                columns.Add(field.TargetField)
                Parameters.Add(New SqlParameter("@p" & Parameters.Count, Row(field.SourceField)))
            Next
            Dim sql As String = String.Format("INSERT INTO [{0}] ([{1}]) VALUES ({2}); SELECT SCOPE_IDENTITY()", Table, String.Join("], [", columns), String.Join(", ", Parameters.Select(Function(p) p.ParameterName)))
            Return CInt(SqlHelper.ExecuteDatatable(sql, ConnectionString, Parameters.ToArray).Rows(0)(0))
        End Function

    End Class

End Namespace
