Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' A saved template filter: a row of the filter book's fixed header table, its conditions the
    ''' rows of the detail table that point to it (cve_doc), on the system connection. A condition's
    ''' joiner (Concatena) is kept in Filter_Definition, its help in TableSelector and Obligatorio in
    ''' MandatoryColumn; its SectionType and SoloLectura have no column in the book.
    ''' </summary>
    Public Class CLS_TemplateFilters

        ''' <summary>
        ''' Filter headers; a header's ID is the FilterId its conditions point to.
        ''' </summary>
        Private Const HeaderTable As String = "[Configuraciones de las Plantillas de Libros de datos Internos]"
        ''' <summary>
        ''' One row per condition, tied to its header by cve_doc.
        ''' </summary>
        Private Const DetailTable As String = "[Configuraciones de las Plantillas de Libros de datos Internos_HIS]"
        ''' <summary>
        ''' The alias renames ID to FilterId so ToEntities fills this class's own properties.
        ''' </summary>
        Private Const HeaderColumns As String = "ID AS FilterId, TemplateId, FilterDescription, FilterSelection, ModifiedQuery"
        ''' <summary>
        ''' The aliases give the condition entity its property names: Filter_Definition becomes
        ''' Concatena, MandatoryColumn becomes Obligatorio, and TableSelector becomes FieldHelpId.
        ''' </summary>
        Private Const DetailColumns As String = "ID AS Id, VariableName, Filter_Definition AS Concatena, FieldName, FieldDescription, FieldBookType, [Operator], DefValue, Ask, MandatoryColumn AS Obligatorio, EnvironmentVariable, TableSelector AS FieldHelpId"

        ''' <summary>
        ''' 0 for a filter not yet saved or not found; Insert sets it.
        ''' </summary>
        Public Property FilterId As Integer
        Public Property TemplateId As Integer
        Public Property FilterDescription As String
        Public Property FilterSelection As String
        Public Property ModifiedQuery As Boolean
        ''' <summary>
        ''' Nothing means the conditions were not loaded, and Insert and Update leave them
        ''' untouched. An empty list makes them delete every condition.
        ''' </summary>
        Public Property FilterCollection As List(Of CLS_TemplateFilters_Detail)

        Private Shared ReadOnly Property ConnectionString As String
            Get
                Return PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End Get
        End Property

        ''' <summary>
        ''' Leaves FilterId at 0 and FilterCollection as Nothing, so Insert writes only the header.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>Loads the filter with its conditions; FilterId stays 0 when there is no such filter.</summary>
        Public Sub New(ByVal FilterId As Integer)
            ' Find also loads the conditions, so the loaded filter arrives complete.
            Dim found As CLS_TemplateFilters = Find("WHERE ID = @FilterId", New SqlParameter("@FilterId", FilterId)).FirstOrDefault
            ' An unknown id leaves every property at its default.
            If found Is Nothing Then Return
            Me.FilterId = found.FilterId
            TemplateId = found.TemplateId
            FilterDescription = found.FilterDescription
            FilterSelection = found.FilterSelection
            ModifiedQuery = found.ModifiedQuery
            ' The list built by Find is taken over as it is.
            FilterCollection = found.FilterCollection
        End Sub

        Private Shared Function Find(ByVal Where As String, ByVal ParamArray Parameters() As SqlParameter) As List(Of CLS_TemplateFilters)
            ' Headers are read first, then one detail query runs per header, so N filters cost N +
            ' 1 queries.
            Dim filters = SQLFunctions.ToEntities(Of CLS_TemplateFilters)(SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM {1} {2} ORDER BY ID", HeaderColumns, HeaderTable, Where), ConnectionString, Parameters))
            For Each filter As CLS_TemplateFilters In filters
                ' Conditions come back by ID. Since SaveDetails inserts them in list order, this
                ' returns them in the saved order.
                filter.FilterCollection = SQLFunctions.ToEntities(Of CLS_TemplateFilters_Detail)(SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM {1} WHERE cve_doc = @FilterId ORDER BY ID", DetailColumns, DetailTable), ConnectionString, New SqlParameter("@FilterId", filter.FilterId)))
            Next
            Return filters
        End Function

        Private Function HeaderValues() As SqlParameter()
            ' @FilterId is used only by the update's WHERE; the insert ignores it.
            Return {New SqlParameter("@TemplateId", TemplateId), New SqlParameter("@FilterDescription", FilterDescription), New SqlParameter("@FilterSelection", FilterSelection),
                New SqlParameter("@ModifiedQuery", ModifiedQuery), New SqlParameter("@FilterId", FilterId)}
        End Function

        ''' <summary>Adds the filter and its conditions; returns the new FilterId.</summary>
        Public Function Insert() As Integer
            ' FilterId must be set from SCOPE_IDENTITY before SaveDetails runs, because
            ' SaveDetails writes it into each condition's cve_doc.
            FilterId = CInt(SqlHelper.ExecuteScalar(String.Format("INSERT INTO {0} (TemplateId, FilterDescription, FilterSelection, ModifiedQuery) VALUES (@TemplateId, @FilterDescription, @FilterSelection, @ModifiedQuery); SELECT SCOPE_IDENTITY()", HeaderTable), ConnectionString, HeaderValues()))
            SaveDetails()
            Return FilterId
        End Function

        ''' <summary>Rewrites the filter, and its conditions when it carries them; returns the rows changed.</summary>
        Public Function Update() As Integer
            ' The result counts only the header rows changed, not the conditions.
            Update = SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET TemplateId = @TemplateId, FilterDescription = @FilterDescription, FilterSelection = @FilterSelection, ModifiedQuery = @ModifiedQuery WHERE ID = @FilterId", HeaderTable), ConnectionString, HeaderValues())
            SaveDetails()
        End Function

        Private Sub SaveDetails()
            If FilterCollection Is Nothing Then Return
            ' Conditions are replaced, not merged: every row with this cve_doc is deleted, then
            ' the list is inserted anew.
            SqlHelper.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE cve_doc = @FilterId", DetailTable), ConnectionString, New SqlParameter("@FilterId", FilterId))
            For Each detail As CLS_TemplateFilters_Detail In FilterCollection
                ' Each condition's Id is overwritten with its new identity, so Ids kept from an
                ' earlier read no longer exist after a save. EnvironmentVariable is converted with
                ' CInt before it is sent.
                detail.Id = CInt(SqlHelper.ExecuteScalar(String.Format("INSERT INTO {0} (cve_doc, VariableName, Filter_Definition, FieldName, FieldDescription, FieldBookType, [Operator], DefValue, Ask, MandatoryColumn, EnvironmentVariable, TableSelector) " &
                    "VALUES (@FilterId, @VariableName, @Concatena, @FieldName, @FieldDescription, @FieldBookType, @Operator, @DefValue, @Ask, @Obligatorio, @EnvironmentVariable, @FieldHelpId); SELECT SCOPE_IDENTITY()", DetailTable), ConnectionString,
                    New SqlParameter("@FilterId", FilterId), New SqlParameter("@VariableName", detail.VariableName), New SqlParameter("@Concatena", detail.Concatena),
                    New SqlParameter("@FieldName", detail.FieldName), New SqlParameter("@FieldDescription", detail.FieldDescription), New SqlParameter("@FieldBookType", detail.FieldBookType),
                    New SqlParameter("@Operator", detail.Operator), New SqlParameter("@DefValue", detail.DefValue), New SqlParameter("@Ask", detail.Ask), New SqlParameter("@Obligatorio", detail.Obligatorio),
                    New SqlParameter("@EnvironmentVariable", CInt(detail.EnvironmentVariable)), New SqlParameter("@FieldHelpId", detail.FieldHelpId)))
            Next
        End Sub

        Public Shared Function FilterisValidforTemplate(ByVal FilterId As Integer, ByVal TemplateId As Integer) As Boolean
            ' True only when a filter with that ID exists and belongs to that template; COUNT(*)
            ' never returns NULL.
            Return CInt(SqlHelper.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0} WHERE ID = @FilterId AND TemplateId = @TemplateId", HeaderTable), ConnectionString,
                New SqlParameter("@FilterId", FilterId), New SqlParameter("@TemplateId", TemplateId))) > 0
        End Function

        ''' <summary>Query by example: filters on the Id and TemplateId when not 0, the texts when not Nothing, ModifiedQuery when True.</summary>
        Public Shared Function FindBy(ByVal Filter As CLS_TemplateFilters) As List(Of CLS_TemplateFilters)
            Dim where As New List(Of String), parameters As New List(Of SqlParameter)
            ' An Id or TemplateId of 0 means any.
            If Filter.FilterId <> 0 Then where.Add("ID = @FilterId") : parameters.Add(New SqlParameter("@FilterId", Filter.FilterId))
            If Filter.TemplateId <> 0 Then where.Add("TemplateId = @TemplateId") : parameters.Add(New SqlParameter("@TemplateId", Filter.TemplateId))
            ' Texts filter when they are not Nothing; an empty string still filters.
            If Filter.FilterDescription IsNot Nothing Then where.Add("FilterDescription = @FilterDescription") : parameters.Add(New SqlParameter("@FilterDescription", Filter.FilterDescription))
            If Filter.FilterSelection IsNot Nothing Then where.Add("FilterSelection = @FilterSelection") : parameters.Add(New SqlParameter("@FilterSelection", Filter.FilterSelection))
            ' ModifiedQuery filters only when True, and False means any, so no call can ask for
            ' the filters that have it off.
            If Filter.ModifiedQuery Then where.Add("ModifiedQuery = @ModifiedQuery") : parameters.Add(New SqlParameter("@ModifiedQuery", True))
            ' With no condition, every filter is returned, each with its conditions loaded.
            Return Find(If(where.Count = 0, String.Empty, "WHERE " & String.Join(" AND ", where)), parameters.ToArray)
        End Function

        ''' <summary>The filters of a template.</summary>
        Public Shared Function GetSimpleHelpByTemplate(ByVal TemplateId As Integer) As DataTable
            ' The ID and description of one template's filters, ordered by description.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT ID, FilterDescription FROM {0} WHERE TemplateId = @TemplateId ORDER BY FilterDescription", HeaderTable), ConnectionString, New SqlParameter("@TemplateId", TemplateId))
        End Function

        Public Shared Function GetSimpleHelpTable() As DataTable
            ' Adds TemplateId to the list of all filters.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT ID, TemplateId, FilterDescription FROM {0} ORDER BY FilterDescription", HeaderTable), ConnectionString)
        End Function

        ''' <summary>0 when no filter has that description.</summary>
        Public Shared Function GetFilterId(ByVal FilterDescription As String) As Integer
            ' When several filters share a description, the scalar is whichever row the server
            ' returns first, because the query has no ORDER BY.
            Dim id As Object = SqlHelper.ExecuteScalar(String.Format("SELECT ID FROM {0} WHERE FilterDescription = @FilterDescription", HeaderTable), ConnectionString, New SqlParameter("@FilterDescription", FilterDescription))
            ' No row gives Nothing and a NULL ID gives DBNull; both become 0.
            Return If(id Is Nothing OrElse id Is DBNull.Value, 0, CInt(id))
        End Function

        ''' <summary>The filters by description, as the library copier matches them.</summary>
        Public Shared Function GetSimpleHelpTableActualizarProyectobyBiblioteca() As DataTable
            ' Same columns and order as GetSimpleHelpByTemplate, across all templates.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT ID, FilterDescription FROM {0} ORDER BY FilterDescription", HeaderTable), ConnectionString)
        End Function

    End Class

End Namespace
