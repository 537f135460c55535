Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' The saved state of a user's report workspace (table SessWorkSpace): the report
    ''' (WsReport_Id), the query and the answers to its prompts.
    ''' </summary>
    Public Class CLS_SessWorkSpace

        ''' <summary>
        ''' Table name passed to SQLFunctions by Insert, Update and FindBy. The Id constructor names
        ''' the table in its own query text instead, so renaming the table means changing both
        ''' places.
        ''' </summary>
        Private Const TableName As String = "SessWorkSpace"

        Public Property Id As Integer
        Public Property WsReport_Id As Integer
        Public Property User_Ini As String = String.Empty
        Public Property Chain As String = String.Empty
        Public Property SqlStatement As String = String.Empty
        Public Property Actual_Prompts As String = String.Empty
        Public Property Filter_Selection As String = String.Empty
        Public Property Aditional_Info1 As String = String.Empty
        Public Property Aditional_Info2 As String = String.Empty
        Public Property Aditional_Info3 As String = String.Empty

        Private mConnectionString As String

        ''' <summary>
        ''' Returns the system connection string until a value is set. Setting Nothing brings that
        ''' fallback back.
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

        ''' <summary>Loads the workspace; when there is none every property keeps its default.</summary>
        Public Sub New(Id As Integer)
            ' Inside this constructor nothing can have set mConnectionString yet, so the load
            ' always reads from the system connection.
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM SessWorkSpace WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            ' ToEntities builds a separate instance, and its values are copied onto Me field by
            ' field. Without a row, FirstOrDefault gives Nothing and the defaults stay.
            Dim found = SQLFunctions.ToEntities(Of CLS_SessWorkSpace)(table).FirstOrDefault
            If found IsNot Nothing Then
                ' Me.Id is needed because the parameter Id hides the property here.
                Me.Id = found.Id : WsReport_Id = found.WsReport_Id : User_Ini = found.User_Ini : Chain = found.Chain : SqlStatement = found.SqlStatement
                Actual_Prompts = found.Actual_Prompts : Filter_Selection = found.Filter_Selection
                Aditional_Info1 = found.Aditional_Info1 : Aditional_Info2 = found.Aditional_Info2 : Aditional_Info3 = found.Aditional_Info3
            End If
        End Sub

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert() As Integer
            ' The row is written on this instance's ConnectionString, and "Id" is named as the key
            ' column.
            Return SQLFunctions.Insert(TableName, Me, "Id", ConnectionString)
        End Function

        Public Function Update() As Integer
            ' Rewrites the row whose Id equals this instance's Id, on this instance's connection.
            Return SQLFunctions.Update(TableName, Me, "Id", ConnectionString)
        End Function

        ''' <summary>Query by example: filters on the properties that differ from a new instance.</summary>
        Public Shared Function FindBy(WorkSpace As CLS_SessWorkSpace) As List(Of CLS_SessWorkSpace)
            ' Searches on the filter's own ConnectionString, so a filter whose connection was
            ' never set searches the system database.
            Return SQLFunctions.FindBy(TableName, WorkSpace, WorkSpace.ConnectionString)
        End Function

    End Class

End Namespace
