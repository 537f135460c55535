Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>Alert configurations (table AlertasConfig), each for a section (SECTION_ID).</summary>
    Public Class CLS_AlertasConfigDAL

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the process month and year of the configurations that Filter, an "AND …" condition
        ''' on BASE_DATA, selects; returns how many changed.
        ''' </summary>
        Public Function UpdateProcessMonth(ByVal Filter As String, ByVal Month As Integer, ByVal Year As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery("UPDATE AlertasConfig SET MesProceso = @Month, AnioProceso = @Year WHERE Id IN (SELECT BASE_DATA.Id FROM AlertasConfig BASE_DATA WHERE 1 = 1 " & Filter & ")",
                ConnectionString, New SqlParameter("@Month", Month), New SqlParameter("@Year", Year))
        End Function

    End Class

End Namespace
