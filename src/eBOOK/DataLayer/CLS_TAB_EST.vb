Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>
    ''' Reads the helps (table TAB_EST) that fields are bound to.
    ''' </summary>
    Public Class CLS_TAB_EST

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>An empty help when there is none with that Id.</summary>
        Public Function GetTab_Est(ByVal Id As Integer) As CLS_TabEstInfo
            Dim table As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM TAB_EST WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            Return If(SQLFunctions.ToEntities(Of CLS_TabEstInfo)(table).FirstOrDefault, New CLS_TabEstInfo)
        End Function

    End Class

End Namespace
