Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Common.DataLayer

    ''' <summary>The environment variable store: table EnvironmentVariables, one value a variable name.</summary>
    Public Class CLS_EnvironmentVariablesDAL

        ''' <summary>
        ''' Reads the value stored for a variable name in EnvironmentVariables. It uses the
        ''' instance's connection string, else the global system string read at each call.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when the variable has no value.</summary>
        Public Function GetValue(ByVal Variable As String) As Object
            Dim value As Object = SqlHelper.ExecuteScalar("SELECT Value FROM EnvironmentVariables WHERE Variable = @Variable", ConnectionString, New SqlParameter("@Variable", Variable))
            ' A NULL Value column arrives as DBNull.Value and is returned as Nothing; any other
            ' result passes through unchanged.
            Return If(value Is DBNull.Value, Nothing, value)
        End Function

    End Class

End Namespace
