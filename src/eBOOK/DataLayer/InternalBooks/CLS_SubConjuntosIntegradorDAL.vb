Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Integrator and sub-set links: the rows of the iIntegradorSubConjuntos book's fixed header
    ''' table, on the system connection.
    ''' </summary>
    Public Class CLS_SubConjuntosIntegradorDAL

        ''' <summary>
        ''' The aliases rename the columns to the entity's property names, so ToEntities and
        ''' FindFirst fill Id, IntegradorId, SubconjuntoId and SubconjuntoName.
        ''' </summary>
        Private Const Columns As String = "ID AS Id, Integrador_Id_analitica AS IntegradorId, Subconjunto_Id_analitica AS SubconjuntoId, ConjuntoNombre AS SubconjuntoName"

        Private Shared ReadOnly Property ConnectionString As String
            Get
                ' Shared and read-only, so every call uses the global system connection with no
                ' per-object override.
                Return PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End Get
        End Property

        Private Shared Function Find(ByVal Where As String, ByVal Parameters As List(Of SqlParameter)) As DataTable
            ' Where is placed between the table and ORDER BY. It must be empty or a full WHERE
            ' clause whose parameters are all in Parameters. Rows always come back by ID.
            Return SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM iIntegradorSubConjuntos {1} ORDER BY ID", Columns, Where), ConnectionString, Parameters.ToArray)
        End Function

        ''' <summary>Nothing when there is no such link.</summary>
        Public Shared Function GetEntityObject(ByVal Id As Integer) As CLS_SubConjuntosIntegradorInfo
            ' Columns is passed so this lookup returns the same aliased shape as FindBy.
            Return SQLFunctions.FindFirst(Of CLS_SubConjuntosIntegradorInfo)("iIntegradorSubConjuntos", "ID", Id, ConnectionString, Columns)
        End Function

        ''' <summary>The link's Id; 0 when the integrator and the sub-set are not linked.</summary>
        Public Shared Function GetIdRelacion_IntegradorIdSubConjuntoId(ByVal idIntegrador As Integer, ByVal idSubconjunto As Integer) As Integer
            ' With both ids set and Id left 0, the filter becomes WHERE Integrador_Id_analitica =
            ' @IntegradorId AND Subconjunto_Id_analitica = @SubconjuntoId. Duplicate links give
            ' the lowest ID because Find orders by ID.
            Dim found = FindBy(New CLS_SubConjuntosIntegradorInfo With {.IntegradorId = idIntegrador, .SubconjuntoId = idSubconjunto}).FirstOrDefault
            Return If(found Is Nothing, 0, found.Id)
        End Function

        Private Shared Function Values(ByVal Info As CLS_SubConjuntosIntegradorInfo) As SqlParameter()
            ' One parameter set serves both statements; the insert simply leaves @Id unused.
            Return {New SqlParameter("@IntegradorId", Info.IntegradorId), New SqlParameter("@SubconjuntoId", Info.SubconjuntoId), New SqlParameter("@SubconjuntoName", Info.SubconjuntoName), New SqlParameter("@Id", Info.Id)}
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Shared Function Insert(ByVal Info As CLS_SubConjuntosIntegradorInfo) As Integer
            ' SCOPE_IDENTITY in the same batch yields this insert's identity, which is also
            ' written back into Info.
            Info.Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO iIntegradorSubConjuntos (Integrador_Id_analitica, Subconjunto_Id_analitica, ConjuntoNombre) VALUES (@IntegradorId, @SubconjuntoId, @SubconjuntoName); SELECT SCOPE_IDENTITY()", ConnectionString, Values(Info)))
            Return Info.Id
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Shared Function Update(ByVal Info As CLS_SubConjuntosIntegradorInfo) As Integer
            ' Rewrites the three columns of the row with Info.Id; returns 0 when no row has it.
            Return SqlHelper.ExecuteNonQuery("UPDATE iIntegradorSubConjuntos SET Integrador_Id_analitica = @IntegradorId, Subconjunto_Id_analitica = @SubconjuntoId, ConjuntoNombre = @SubconjuntoName WHERE ID = @Id", ConnectionString, Values(Info))
        End Function

        ''' <summary>Query by example: filters on the Id when not 0 and on the values given (not Nothing).</summary>
        Public Shared Function FindBy(ByVal Filter As CLS_SubConjuntosIntegradorInfo) As List(Of CLS_SubConjuntosIntegradorInfo)
            Dim where As New List(Of String), parameters As New List(Of SqlParameter)
            ' A Nothing filter, like an empty one, returns every link.
            If Filter IsNot Nothing Then
                ' Id 0 means any Id; each other value means any when it is Nothing.
                If Filter.Id <> 0 Then where.Add("ID = @Id") : parameters.Add(New SqlParameter("@Id", Filter.Id))
                If Filter.IntegradorId IsNot Nothing Then where.Add("Integrador_Id_analitica = @IntegradorId") : parameters.Add(New SqlParameter("@IntegradorId", Filter.IntegradorId))
                If Filter.SubconjuntoId IsNot Nothing Then where.Add("Subconjunto_Id_analitica = @SubconjuntoId") : parameters.Add(New SqlParameter("@SubconjuntoId", Filter.SubconjuntoId))
                If Filter.SubconjuntoName IsNot Nothing Then where.Add("ConjuntoNombre = @SubconjuntoName") : parameters.Add(New SqlParameter("@SubconjuntoName", Filter.SubconjuntoName))
            End If
            ' No condition gives an empty Where, so Find reads the whole table.
            Return SQLFunctions.ToEntities(Of CLS_SubConjuntosIntegradorInfo)(Find(If(where.Count = 0, String.Empty, "WHERE " & String.Join(" AND ", where)), parameters))
        End Function

        ''' <summary>The sub-sets linked to the integrator configuration.</summary>
        Public Shared Function getSimpleTableByIdConfig(ByVal IdIntegradorConfig As Integer) As DataTable
            ' Same aliased columns and order as FindBy, but returned as a DataTable.
            Return Find("WHERE Integrador_Id_analitica = @IntegradorId", New List(Of SqlParameter) From {New SqlParameter("@IntegradorId", IdIntegradorConfig)})
        End Function

    End Class

End Namespace
