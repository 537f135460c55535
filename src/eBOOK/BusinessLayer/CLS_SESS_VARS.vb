' Keeps named string variables in the database under a numeric session id stored as a string. The
' parameterless constructor inserts a session header row and keeps its new id. The other
' constructor adopts an existing id and falls back to "0". getVar and putVar then read or upsert
' detail rows keyed by that id and a name, and closeSession removes the details before the header.
Imports LORVAVEX.PROCNASA

Namespace eBook.BusinessLayer
Public Class CLS_SESS_VARS
    ''' <summary>
    ''' Holds an integer in string form, and stays Nothing when CreateSession fails or gets a
    ''' non-positive id.
    ''' </summary>
    Private mSessionId As String
    Public Sub New()
        CreateSession()
    End Sub
    Public Sub New(sessionid As String)
        If sessionid Is Nothing Then
            mSessionId = 0
        End If
        Try
            ' The implicit conversion throws for a non-numeric string such as "abc", so the catch
            ' stores "0" instead.
            Dim id As Integer = sessionid
            mSessionId = id
        Catch
            mSessionId = 0
        End Try
    End Sub
    Private Sub CreateSession()
        Try
            Dim newSessionId As Integer
            newSessionId = New eBOOK.DataLayer.CLS_SESSVARS_HDR() With {
                    .Create_Date = DateAndTime.Today,
                    .Create_User = [GLOBAL].gUsuario.Iniciales,
                    .Session_Status = 1
                    }.Insert()
            ' A non-positive id from Insert leaves the session id unset, so closeSession later
            ' does nothing.
            If newSessionId > 0 Then
                mSessionId = newSessionId
            End If
        Catch ex As Exception
            Console.WriteLine(ea.aox(1960379247) + ex.Message)
        End Try
    End Sub
    Public Sub closeSession()
        Try
            If mSessionId IsNot Nothing AndAlso IsNumeric(mSessionId) AndAlso CInt(mSessionId) > 0 Then
                ' Variables are cleared before the header row is deleted, and both steps are
                ' skipped for "0" or an unset id.
                eBOOK.DataLayer.CLS_SESSVARS_DET.ClearVariables(CInt(mSessionId))
                Dim header As New eBOOK.DataLayer.CLS_SESSVARS_HDR(CInt(mSessionId))
                header.Delete()
            End If
        Catch ex As Exception
            Console.WriteLine(ea.aox(1960379020) + ex.TargetSite.Name + ea.aox(1960339782) + ex.Message)
        End Try
    End Sub

    Public Function getVar(varName As String, ByRef found As Boolean) As String
        Try
            Dim varRow As New eBOOK.DataLayer.CLS_SESSVARS_DET(mSessionId, varName)
            ' A Session_Id above 0 is the sign that a row was loaded for this name. When an
            ' exception is thrown, found is set to False.
            If varRow.Session_Id > 0 Then
                found = True
                Return varRow.Var_Value
            Else
                found = False
                Return String.Empty
            End If
        Catch ex As Exception
            Console.WriteLine(ea.aox(1960379078) + ex.TargetSite.Name + ea.aox(1960339782) + ex.Message)
            found = False
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Looks the row up by session and name, then updates it if found or inserts it under this
    ''' session; True means no exception was raised.
    ''' </summary>
    Public Function putVar(varName As String, varValue As String) As Boolean
        Try
            Dim varRow As New eBOOK.DataLayer.CLS_SESSVARS_DET(mSessionId, varName)
            varRow.Var_Name = varName
            varRow.Var_Value = varValue
            If varRow.Session_Id > 0 Then
                varRow.Update()
            Else
                varRow.Session_Id = mSessionId
                varRow.Insert()
            End If
            varRow = Nothing
            Return True
        Catch ex As Exception
            Console.WriteLine(ea.aox(1960379126) + ex.TargetSite.Name + ea.aox(1960339782) + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string rather than Nothing when no id was set.
    ''' </summary>
    Public Function getSessionId() As String
        If mSessionId Is Nothing Then
            Return String.Empty
        End If
        Return mSessionId.Trim
    End Function


End Class
End Namespace
