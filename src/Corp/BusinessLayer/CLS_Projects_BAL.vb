' Loads project records from the corporate database and returns them as CLS_ProjectInfo objects
' decrypted by CLS_Project. Most lookups first call
' CLS_MinetraCorpWebService_BAL.HasConnectionDbMinetra, which may reread or rewrite the shared
' corporate configuration, then read a DataTable from CLS_Projects_DAL. The connection-string
' overload of GetProject and GetProjectByClave skip that check.
#Region " Imports "

Imports LORVAVEX.MINETRA.CoreFoundation.Corp.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects

#End Region

Namespace Corp.BusinessLayer
''' <summary>
''' Classe BAL para la tabla t_Project
''' </summary>
Public Class CLS_Projects_BAL

#Region "Public Methods"

    Public Shared Function GetProjects() As List(Of CLS_ProjectInfo)
        Try

            ' The no-connection exception is thrown inside the Try, so callers receive it wrapped
            ' again by the Catch below.
            If Not CLS_MinetraCorpWebService_BAL.HasConnectionDbMinetra Then Throw New Exception(aox(1960344138))
            Dim dt As DataTable = CLS_Projects_DAL.GetProjects()
            ' A null or empty table returns Nothing rather than an empty list, so callers must
            ' test for Nothing.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' One CLS_Project object decrypts every row through GetEntityObjectDecrypt.
                Dim entity As New CLS_Project
                Dim Result As New List(Of CLS_ProjectInfo)
                For Each Row As DataRow In dt.Rows
                    Result.Add(entity.GetEntityObjectDecrypt(Row))
                Next

                Return Result
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(aox(1960333907), ex.Message))
        End Try
    End Function

    Public Shared Function GetProject(ByVal IdProject As Integer) As CLS_ProjectInfo
        Try

            If Not CLS_MinetraCorpWebService_BAL.HasConnectionDbMinetra Then Throw New Exception(aox(1960344138))
            ' Only the first row is used; an id that matches nothing returns Nothing.
            Dim dt As DataTable = CLS_Projects_DAL.GetProject(IdProject)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim entity As New CLS_Project
                Return entity.GetEntityObjectDecrypt(dt.Rows(0))

            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(aox(1960344112), ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' This overload uses the given connection string and skips HasConnectionDbMinetra and its side
    ''' effects.
    ''' </summary>
    Public Shared Function GetProject(ByVal IdProject As Integer, ByVal ConnectionString As String) As CLS_ProjectInfo
        Try

            ' The table is read through the supplied connection string, so the result does not
            ' depend on the shared configuration.
            Dim dt As DataTable = CLS_Projects_DAL.GetProject(IdProject, ConnectionString)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim entity As New CLS_Project
                Return entity.GetEntityObjectDecrypt(dt.Rows(0))

            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(aox(1960344112), ex.Message))
        End Try

    End Function

    Public Shared Function GetProjectsDbMinetra(ByVal SerialKey As String) As List(Of CLS_ProjectInfo)
        Try

            If Not CLS_MinetraCorpWebService_BAL.HasConnectionDbMinetra Then Throw New Exception(aox(1960344138))
            ' The DAL filters by SerialKey; empty and failure cases behave as in GetProjects, with
            ' their own error text.
            Dim dt As DataTable = CLS_Projects_DAL.GetProjectsDbMinetra(SerialKey)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim entity As New CLS_Project
                Dim Result As New List(Of CLS_ProjectInfo)
                For Each Row As DataRow In dt.Rows
                    Result.Add(entity.GetEntityObjectDecrypt(Row))
                Next

                Return Result
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(aox(1960342928), ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Obtiene un proyecto por su clave
    ''' </summary>
    ''' <param name="Clave">Clave del proyecto</param>
    ''' <returns>DataTable con los datos del proyecto</returns>
    Public Shared Function GetProjectByClave(ByVal Clave As String) As DataTable
        Try
            ' The DAL's DataTable is returned as is, with no connection check and no decryption,
            ' so fields arrive in their stored form.
            Return CLS_Projects_DAL.GetProjectByClave(Clave)
        Catch ex As Exception
            Throw New Exception(String.Format(aox(1960342960), ex.Message))
        End Try
    End Function

#End Region

End Class
End Namespace
