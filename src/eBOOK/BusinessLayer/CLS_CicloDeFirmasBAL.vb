Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer

    ''' <summary>Signature cycles (table CicloDeFirmas), known by their Clave.</summary>
    Public Class CLS_CicloDeFirmasBAL

        ''' <summary>
        ''' Table that every query of this class targets.
        ''' </summary>
        Private Const TableName As String = "CicloDeFirmas"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Same fallback as the other business classes: Nothing means use the system
                ' connection string, re-read on each access.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Nothing when there is no such cycle.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_CicloDeFirmasInfo
            ' Looks up the row whose Id column equals Id and maps it to the info object.
            Return SQLFunctions.FindFirst(Of CLS_CicloDeFirmasInfo)(TableName, "Id", Id, ConnectionString)
        End Function

        ''' <summary>Nothing when there is no cycle with that Clave.</summary>
        Public Function GetEntityObject(ByVal Clave As String) As CLS_CicloDeFirmasInfo
            ' The same lookup as above, on the Clave column instead of Id.
            Return SQLFunctions.FindFirst(Of CLS_CicloDeFirmasInfo)(TableName, "Clave", Clave, ConnectionString)
        End Function

        ''' <summary>Adds the cycle (Id 0) or rewrites it; returns its Id.</summary>
        Public Function Save(ByVal Ciclo As CLS_CicloDeFirmasInfo) As Integer
            Try
                ' An Id above 0 means the cycle exists and is updated by Id; 0 or a negative Id
                ' inserts it. The Id returned below is read from Ciclo after the call, so for an
                ' insert it is whatever Insert leaves in the object.
                If Ciclo.Id > 0 Then SQLFunctions.Update(TableName, Ciclo, "Id", ConnectionString) Else SQLFunctions.Insert(TableName, Ciclo, "Id", ConnectionString)
                Return Ciclo.Id
            Catch ex As Exception
                ' Callers get a plain Exception with the composed message; the original exception
                ' is not attached.
                Dim msg As String = String.Format("Error al guardar el ciclo de firmas: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
