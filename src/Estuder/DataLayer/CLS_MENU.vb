Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.DataLayer

    ''' <summary>
    ''' The Estuder menu items (table MENU); ProgramCode names the program (satellite) an item belongs to.
    ''' </summary>
    Public Class CLS_MENU

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Removes the items of the program; returns how many.</summary>
        Public Function DeleteSatelliteMenu(ByVal ProgramCode As String) As Integer
            Return SqlHelper.ExecuteNonQuery("DELETE FROM MENU WHERE ProgramCode = @ProgramCode", ConnectionString, New SqlParameter("@ProgramCode", ProgramCode))
        End Function

    End Class

End Namespace
