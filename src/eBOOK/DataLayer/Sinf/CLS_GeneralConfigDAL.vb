Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Sinf
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.Sinf

    ''' <summary>
    ''' The general configuration of the accounting module (table eConfigGral, one record).
    ''' </summary>
    Public Class CLS_GeneralConfigDAL

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The configuration record; Nothing when there is none.</summary>
        Public Function GetEntityObject() As CLS_GeneralConfigInfo
            Return SQLFunctions.ToEntities(Of CLS_GeneralConfigInfo)(SqlHelper.ExecuteDatatable("SELECT TOP 1 * FROM eConfigGral ORDER BY Id", ConnectionString)).FirstOrDefault
        End Function

        ''' <summary>The write-off account; empty when there is no record.</summary>
        Public Function GetCtaBajaAldevia() As String
            Dim value = SqlHelper.ExecuteScalar("SELECT TOP 1 CtaBajaAldevia FROM eConfigGral ORDER BY Id", ConnectionString)
            Return If(value Is Nothing OrElse value Is DBNull.Value, String.Empty, value.ToString)
        End Function

    End Class

End Namespace
