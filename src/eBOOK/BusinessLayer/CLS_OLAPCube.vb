Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.BusinessLayer

    ''' <summary>OLAP cubes (table OLAPCube), each built on a report.</summary>
    Public Class CLS_OLAPCube

        Private Const TableName As String = "OLAPCube"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The cube, or Nothing when there is none; without IncludeSource only its Id and Name are read.</summary>
        Public Function GetEntityObject(ByVal Id As Integer, ByVal IncludeSource As Boolean) As CLS_OLAPCubeInfo
            Return SQLFunctions.FindFirst(Of CLS_OLAPCubeInfo)(TableName, "Id", Id, ConnectionString, If(IncludeSource, "*", "Id, Name"))
        End Function

        ''' <summary>0 when there is no cube with that name.</summary>
        Public Function GetId(ByVal Name As String) As Integer
            Return CInt(SqlHelper.ExecuteScalar("SELECT ISNULL(MIN(Id), 0) FROM OLAPCube WHERE Name = @Name", ConnectionString, New SqlParameter("@Name", Name)))
        End Function

        ''' <summary>Adds the cube (Id 0) or rewrites it; returns its Id.</summary>
        Public Function Save(ByVal Cube As CLS_OLAPCubeInfo) As Integer
            Try
                If Cube.Id > 0 Then SQLFunctions.Update(TableName, Cube, "Id", ConnectionString) Else SQLFunctions.Insert(TableName, Cube, "Id", ConnectionString)
                Return Cube.Id
            Catch ex As Exception
                Dim msg As String = String.Format("Error al guardar el cubo OLAP: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
