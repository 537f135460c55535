Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' A view (table VIEWS): a titled presentation of a book's records, optionally under a parent
    ''' view (ParentTemplate).
    ''' </summary>
    Public Class CLS_View

        Private Const TableName As String = "VIEWS"

        Private mConnectionString As String

        Public Property Id As Integer
        Public Property Description As String
        Public Property BookId As Integer
        Public Property ParentTemplate As Integer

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

        ''' <summary>Loads the view; Id stays 0 when there is no such view.</summary>
        Public Sub New(ByVal ViewId As Integer)
            Dim found As CLS_View = SQLFunctions.ToEntities(Of CLS_View)(SqlHelper.ExecuteDatatable("SELECT * FROM VIEWS WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", ViewId))).FirstOrDefault
            If found IsNot Nothing Then
                Id = found.Id : Description = found.Description : BookId = found.BookId : ParentTemplate = found.ParentTemplate
            End If
        End Sub

        ''' <summary>Adds the view (Id 0) or rewrites it; returns its Id.</summary>
        Public Function Save() As Integer
            If Id > 0 Then SQLFunctions.Update(TableName, Me, "Id", ConnectionString) Else SQLFunctions.Insert(TableName, Me, "Id", ConnectionString)
            Return Id
        End Function

        ''' <summary>Id of the view with this description; 0 when there is none.</summary>
        Public Function GetId(ByVal Description As String) As Integer
            Return CInt(SqlHelper.ExecuteScalar("SELECT ISNULL(MIN(Id), 0) FROM VIEWS WHERE Description = @Description", ConnectionString, New SqlParameter("@Description", Description)))
        End Function

    End Class

End Namespace
