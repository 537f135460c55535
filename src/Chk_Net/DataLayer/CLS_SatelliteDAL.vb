Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.PROCNASA.DataAccess

Namespace CHK_NET.DataLayer

    ''' <summary>
    ''' Satellites (add-on modules) registered in the system database (table Satellite). A satellite
    ''' registered without an expiration date expires on the day it is registered.
    ''' </summary>
    Public Class CLS_SatelliteDAL

        ''' <summary>
        ''' Keeps the Satellite table of the system database. It reads satellites (all, or only
        ''' those with LicenseEnabled = 1), registers or updates them by ProgramCode, and sets
        ''' serial keys or verification data or deletes a row. The connection string is the
        ''' instance's own, else the global system string read at each call. Writes return True when
        ''' at least one row changed; UpdateSatellite instead returns the count.
        ''' </summary>
        Private Const Columns As String = "SELECT ProgramCode, ExpirationDate, SerialKey FROM Satellite"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Public Function GetSatellite(ProgramCode As String) As CLS_SatelliteInfo
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(Columns & " WHERE ProgramCode = @ProgramCode", ConnectionString, New SqlParameter("@ProgramCode", ProgramCode))
            ' FirstOrDefault gives Nothing when no row matches; a NULL ExpirationDate leaves the
            ' Date default.
            Return SQLFunctions.ToEntities(Of CLS_SatelliteInfo)(dt).FirstOrDefault()
        End Function

        ''' <summary>The satellites whose licence is enabled.</summary>
        Public Function GetSatellites() As List(Of CLS_SatelliteInfo)
            Return GetSatellites(ConnectionString)
        End Function

        ''' <summary>
        ''' The parameter shadows the property, so this overload queries the connection string
        ''' passed in, not the instance's.
        ''' </summary>
        Public Function GetSatellites(ConnectionString As String) As List(Of CLS_SatelliteInfo)
            Return SQLFunctions.ToEntities(Of CLS_SatelliteInfo)(SqlHelper.ExecuteDatatable(Columns & " WHERE LicenseEnabled = 1", ConnectionString))
        End Function

        Public Function GetAllSatellites() As List(Of CLS_SatelliteInfo)
            Return SQLFunctions.ToEntities(Of CLS_SatelliteInfo)(SqlHelper.ExecuteDatatable(Columns, ConnectionString))
        End Function

        Public Function RegisterSatellite(ProgramCode As String, Version As String) As Boolean
            ' Nothing becomes an empty DateTime?, so Register leaves ExpirationDate out: an insert
            ' leaves it to the table, and an update keeps the stored value.
            Return Register(ProgramCode, Version, Nothing)
        End Function

        Public Function RegisterSatellite(ProgramCode As String, Version As String, ExpirationDate As DateTime) As Boolean
            Return Register(ProgramCode, Version, ExpirationDate)
        End Function

        ''' <summary>Adds the satellite, or sets the version (and expiration) of the one registered.</summary>
        Private Function Register(ProgramCode As String, Version As String, ExpirationDate As DateTime?) As Boolean
            Dim sql As String
            ' The lookup chooses between INSERT and UPDATE. A given date goes into either
            ' statement; without one, the date is left out of both.
            If GetSatellite(ProgramCode) Is Nothing Then
                sql = If(ExpirationDate.HasValue,
                         "INSERT INTO Satellite (ProgramCode, Version, ExpirationDate) VALUES (@ProgramCode, @Version, @ExpirationDate)",
                         "INSERT INTO Satellite (ProgramCode, Version) VALUES (@ProgramCode, @Version)")
            Else
                sql = "UPDATE Satellite SET Version = @Version" & If(ExpirationDate.HasValue, ", ExpirationDate = @ExpirationDate", "") & " WHERE ProgramCode = @ProgramCode"
            End If
            ' The third argument is Nothing exactly when the statement has no @ExpirationDate
            ' placeholder.
            Return SqlHelper.ExecuteNonQuery(sql, ConnectionString, New SqlParameter("@ProgramCode", ProgramCode), New SqlParameter("@Version", Version),
                                             If(ExpirationDate.HasValue, New SqlParameter("@ExpirationDate", ExpirationDate.Value), Nothing)) > 0
        End Function

        Public Function RegisterSatelliteSerialKey(ProgramCode As String, SerialKey As String) As Boolean
            ' This only updates an existing row; for an unregistered ProgramCode no row changes
            ' and the result is False.
            Return SqlHelper.ExecuteNonQuery("UPDATE Satellite SET SerialKey = @SerialKey WHERE ProgramCode = @ProgramCode", ConnectionString,
                                             New SqlParameter("@ProgramCode", ProgramCode), New SqlParameter("@SerialKey", SerialKey)) > 0
        End Function

        Public Function RegisterSatelliteSerialKey(ProgramCode As String, SerialKey As String, ExpirationDate As DateTime) As Boolean
            Return SqlHelper.ExecuteNonQuery("UPDATE Satellite SET SerialKey = @SerialKey, ExpirationDate = @ExpirationDate WHERE ProgramCode = @ProgramCode", ConnectionString,
                                             New SqlParameter("@ProgramCode", ProgramCode), New SqlParameter("@SerialKey", SerialKey), New SqlParameter("@ExpirationDate", ExpirationDate)) > 0
        End Function

        Public Function UnRegisterSatellite(ProgramCode As String) As Boolean
            Return SqlHelper.ExecuteNonQuery("DELETE FROM Satellite WHERE ProgramCode = @ProgramCode", ConnectionString, New SqlParameter("@ProgramCode", ProgramCode)) > 0
        End Function

        ''' <summary>
        ''' Returns the affected row count, so 0 means no satellite has that code.
        ''' </summary>
        Public Function UpdateSatellite(ProgramCode As String, ExpirationDate As DateTime, VerificationDate As DateTime, LicenseEnabled As Boolean) As Integer
            Return SqlHelper.ExecuteNonQuery("UPDATE Satellite SET ExpirationDate = @ExpirationDate, VerificationDate = @VerificationDate, LicenseEnabled = @LicenseEnabled WHERE ProgramCode = @ProgramCode", ConnectionString,
                                             New SqlParameter("@ProgramCode", ProgramCode), New SqlParameter("@ExpirationDate", ExpirationDate),
                                             New SqlParameter("@VerificationDate", VerificationDate), New SqlParameter("@LicenseEnabled", LicenseEnabled))
        End Function

    End Class

End Namespace
