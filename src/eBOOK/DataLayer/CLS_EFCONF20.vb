Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' A dashboard record (table EFCONF20): its workspace book (Cvebloq20), the table that holds
    ''' its operation list (NomRep20), the stored procedure that sums its workspace (Procedure20),
    ''' its detail book and document column, its Excel files, ForRep20 "M"/"P" and Estatus "A"/"E".
    ''' </summary>
    Public Class CLS_EFCONF20

        Private Const TableName As String = "EFCONF20"

        Public Property Id As Integer
        Public Property Nombre20 As String = String.Empty
        Public Property Prompt20 As String = String.Empty
        Public Property NomRep20 As String = String.Empty
        Public Property Menu20 As Integer
        Public Property ForRep20 As String = String.Empty
        Public Property Estatus As String = String.Empty
        Public Property Cvebloq20 As Integer
        Public Property Procedure20 As String = String.Empty
        Public Property BloqDet20 As Integer
        Public Property VistaDet20 As Integer
        Public Property ColNumDoc20 As String = String.Empty
        Public Property RutaXls20 As String = String.Empty
        Public Property XlsFormateado20 As String = String.Empty
        Public Property AttachFormateado20 As Boolean
        Public Property crystalReports As String = String.Empty
        Public Property maximoDetalleCaroneERP As Boolean
        Public Property idReportCaroneERP As Integer
        Public Property AllowZeros As Boolean

        Private mConnectionString As String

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

        ''' <summary>Loads the dashboard; when there is none every property keeps its default.</summary>
        Public Sub New(ByVal Id As Integer)
            Dim found As CLS_EFCONF20 = SQLFunctions.FindFirst(Of CLS_EFCONF20)(TableName, "Id", Id, ConnectionString)
            If found IsNot Nothing Then
                For Each p In GetType(CLS_EFCONF20).GetProperties.Where(Function(x) x.CanWrite AndAlso x.Name <> "ConnectionString")
                    p.SetValue(Me, p.GetValue(found))
                Next
            End If
        End Sub

        ''' <summary>The operation list: the rows of the table NomRep20 in the order of its Id column.</summary>
        Public Function GetOperationConfig() As List(Of CLS_DashBoardOperationConfig)
            Return SQLFunctions.ToEntities(Of CLS_DashBoardOperationConfig)(SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM [{0}] ORDER BY Id", NomRep20), ConnectionString))
        End Function

        ''' <summary>
        ''' Runs the stored procedure Procedure20 with the dashboard's Id (@IdTablero) and the names
        ''' of the given columns, comma-separated (@Columnas; NULL for Nothing); returns its rows.
        ''' </summary>
        Public Function LoadSummatoriesFromStoredProcedure(ByVal Levels As List(Of CLS_CONF_NIVEL)) As DataTable
            Dim columns As Object = If(Levels Is Nothing, CObj(DBNull.Value), String.Join(",", Levels.Select(Function(l) l.Columna.Trim)))
            Return SqlHelper.ExecuteDatatable(String.Format("EXEC [{0}] @IdTablero = @IdTablero, @Columnas = @Columnas", Procedure20), ConnectionString,
                                              New SqlParameter("@IdTablero", Id), New SqlParameter("@Columnas", columns))
        End Function

        ''' <summary>Query by example: filters on the properties that differ from a new instance.</summary>
        Public Shared Function FindBy(ByVal Filter As CLS_EFCONF20) As List(Of CLS_EFCONF20)
            Return SQLFunctions.FindBy(TableName, Filter, Filter.ConnectionString)
        End Function

    End Class

End Namespace
