Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer.DefaultBooks

    ''' <summary>
    ''' Clients: the rows of the client book's header table (eClient). The client tree is the
    ''' clients by country and city (Pais, CteCiu); production and statistics are the amounts a
    ''' hotel records per client and statistic code (table ClientStatistics).
    ''' </summary>
    Public Class CLS_ClientDAL

        Private Const TableName As String = "eClient"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no such client.</summary>
        Public Function GetClient(ByVal Id As Long) As CLS_ClientInfo
            Return SQLFunctions.FindFirst(Of CLS_ClientInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        ''' <summary>The first client with this RFC; Nothing when there is none.</summary>
        Public Function GetClient(ByVal RFC As String) As CLS_ClientInfo
            Return SQLFunctions.FindFirst(Of CLS_ClientInfo)(TableName, "RFC", RFC, ConnectionString)
        End Function

        ''' <summary>The client with this RFC and Id; Nothing when there is none.</summary>
        Public Function GetClient(ByVal RFC As String, ByVal ID As Integer) As CLS_ClientInfo
            Return FindBy(New CLS_ClientInfo With {.RFC = RFC, .Id = ID}).FirstOrDefault
        End Function

        Public Function GetClients() As List(Of CLS_ClientInfo)
            Return FindBy(Nothing)
        End Function

        Public Function ClientExists(ByVal RFC As String) As Boolean
            Return GetClient(RFC) IsNot Nothing
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function UpdateObservacion(ByVal id As Integer, ByVal observ As String) As Integer
            Return SqlHelper.ExecuteNonQuery("UPDATE eClient SET Observacion = @Observacion WHERE ID = @Id", ConnectionString,
                                             New SqlParameter("@Observacion", observ), New SqlParameter("@Id", id))
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal Client As CLS_ClientInfo) As Integer
            Return SQLFunctions.Insert(TableName, Client, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function Update(ByVal Client As CLS_ClientInfo) As Integer
            Return SQLFunctions.Update(TableName, Client, "Id", ConnectionString)
        End Function

        Public Function FindBy(ByVal Client As CLS_ClientInfo) As List(Of CLS_ClientInfo)
            Return FindBy(Client, Nothing)
        End Function

        ''' <summary>Query by example; through the transaction when there is one.</summary>
        Public Function FindBy(ByVal Client As CLS_ClientInfo, ByVal Transaction As CLS_SqlCommandWithTransaction) As List(Of CLS_ClientInfo)
            Return SQLFunctions.FindBy(TableName, Client, ConnectionString, Transaction:=Transaction)
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT ID, CtaCliente, RFC, CteDes FROM eClient ORDER BY CtaCliente", ConnectionString)
        End Function

        Public Function GetClientsByClave(ByVal Clave As String) As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT * FROM eClient WHERE CtaCliente = @Clave", ConnectionString, New SqlParameter("@Clave", Clave))
        End Function

        ''' <summary>The client tree: each client with its country and city.</summary>
        Public Function GetSimpleTreeReport() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT ID, Pais, CteCiu, CtaCliente, CteDes FROM eClient ORDER BY Pais, CteCiu, CtaCliente", ConnectionString)
        End Function

        ''' <summary>Stores the country and city of rows of the client tree; False when there are none.</summary>
        Public Function UpdateClientTree(ByVal Rows() As DataRow) As Boolean
            If Rows Is Nothing OrElse Rows.Length = 0 Then Return False
            Dim transaction As New CLS_SqlCommandWithTransaction(ConnectionString)
            Try
                For Each row As DataRow In Rows
                    transaction.ExecuteNonQuery("UPDATE eClient SET Pais = @Pais, CteCiu = @CteCiu WHERE ID = @Id",
                                                New SqlParameter("@Pais", row("Pais")), New SqlParameter("@CteCiu", row("CteCiu")), New SqlParameter("@Id", row("ID")))
                Next
                transaction.CommitTransaction()
                Return True
            Catch ex As Exception
                transaction.RollbackTransaction()
                Throw New Exception("Error al actualizar el árbol de clientes. " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Clients that meet every given criterion: a blank text or a 0 id leaves it out. Names
        ''' and RFC match in part; Phone and CampainId have no client column and filter nothing.
        ''' </summary>
        Public Function GetSimpleSearchTable(ByVal ComercialName As String, ByVal RFC As String, ByVal Code As String, ByVal CoreBusinessId As Integer, ByVal ExecutiveId As Integer, ByVal MarketSegmentId As Integer, ByVal StatusId As Integer, ByVal ContactName As String, ByVal CountryId As Integer, ByVal StateId As Integer, ByVal Phone As String, ByVal CampainId As Integer) As DataTable
            Dim criteria As Object(,) = {{"CteDes LIKE", ComercialName}, {"RFC LIKE", RFC}, {"CtaCliente =", Code}, {"Sector =", CoreBusinessId},
                {"CveEjecutivoVenta =", ExecutiveId}, {"SegmentoNV =", MarketSegmentId}, {"RegistroActivo =", StatusId}, {"CteCont LIKE", ContactName},
                {"CveCveCta =", CountryId}, {"Moneda =", StateId}}
            Dim where As New List(Of String), parameters As New List(Of SqlParameter)
            For i As Integer = 0 To criteria.GetLength(0) - 1
                Dim value As String = CStr(criteria(i, 1))
                If String.IsNullOrEmpty(value) OrElse value = "0" Then Continue For
                If CStr(criteria(i, 0)).EndsWith("LIKE") Then value = "%" & value & "%"
                where.Add(String.Format("{0} @p{1}", criteria(i, 0), parameters.Count))
                parameters.Add(New SqlParameter("@p" & parameters.Count, value))
            Next
            Dim sql As String = "SELECT ID, CtaCliente, RFC, CteDes, CteCont, Pais, CteCiu FROM eClient"
            If where.Count > 0 Then sql &= " WHERE " & String.Join(" AND ", where)
            Return SqlHelper.ExecuteDatatable(sql & " ORDER BY CteDes", ConnectionString, parameters.ToArray)
        End Function

        ''' <summary>The client tree with each client's production (amounts) at the hotel between the dates.</summary>
        Public Function GetClientTreeProduction(ByVal HotelId As Integer, ByVal InitialDate As Date, ByVal FinalDate As Date) As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT c.Pais, c.CteCiu, c.CtaCliente, c.CteDes, SUM(s.Amount) AS Produccion FROM eClient c " &
                "INNER JOIN ClientStatistics s ON s.CtaCliente = c.CtaCliente WHERE s.HotelId = @HotelId AND s.StatDate BETWEEN @InitialDate AND @FinalDate " &
                "GROUP BY c.Pais, c.CteCiu, c.CtaCliente, c.CteDes ORDER BY c.Pais, c.CteCiu, c.CtaCliente", ConnectionString,
                New SqlParameter("@HotelId", HotelId), New SqlParameter("@InitialDate", InitialDate.Date), New SqlParameter("@FinalDate", FinalDate.Date))
        End Function

        ''' <summary>Each client's totals of two statistics at the hotel up to the closing date.</summary>
        Public Function GetStatisticReport(ByVal CloseDate As Date, ByVal HotelId As Integer, ByVal StatCode1 As String, ByVal StatCode2 As String) As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT c.CtaCliente, c.CteDes, SUM(CASE WHEN s.StatCode = @StatCode1 THEN s.Amount ELSE 0 END) AS Estadistica1, " &
                "SUM(CASE WHEN s.StatCode = @StatCode2 THEN s.Amount ELSE 0 END) AS Estadistica2 FROM eClient c INNER JOIN ClientStatistics s ON s.CtaCliente = c.CtaCliente " &
                "WHERE s.HotelId = @HotelId AND s.StatDate <= @CloseDate AND s.StatCode IN (@StatCode1, @StatCode2) GROUP BY c.CtaCliente, c.CteDes ORDER BY c.CtaCliente", ConnectionString,
                New SqlParameter("@HotelId", HotelId), New SqlParameter("@CloseDate", CloseDate.Date), New SqlParameter("@StatCode1", StatCode1), New SqlParameter("@StatCode2", StatCode2))
        End Function

        ''' <summary>Clients without an accounts receivable account (CTADtoSBGA).</summary>
        Public Shared Function cxc_ObtenClientesSinCuenta() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT ID, CtaCliente, RFC, CteDes FROM eClient WHERE ISNULL(CTADtoSBGA, '') = '' ORDER BY CtaCliente", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        End Function

    End Class

End Namespace
