' Resolves environment variable values. The two duplicate-limit variables are read as numeric
' project variables stored under the APPINIT keys, and every other variable comes from the shared
' CLS_EnvironmentVariables lookup. Any failure is written to the console and rethrown with a
' Spanish message.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports DevExpress.XtraEditors

Namespace Common.BusinessLayer

Public Class CLS_EnvironmentVariablesBAL

  Public Const TemplateVersion As String = "1.0.0.0"
  Public Const BookName As String = "EnvironmentVariables"

  Private DALObject As New CLS_EnvironmentVariablesDAL

  Property ConnectionString As String

  Function GetEnvironmentVariableValue(ByVal Variable As CLS_EnvironmentVariables.eVariable) As Object
    Try
      ' Only MAXDUPSEMPLEO and MAXDUPSTITULO take the project-variable path. A missing project
      ' variable returns Nothing instead of raising an error.
      If Variable = CLS_EnvironmentVariables.eVariable.MAXDUPSEMPLEO Or Variable = CLS_EnvironmentVariables.eVariable.MAXDUPSTITULO Then
        Dim BALVariables As New CLS_ProjectVariableBAL
        Select Case Variable
          Case CLS_EnvironmentVariables.eVariable.MAXDUPSEMPLEO
            Dim tmp As CLS_ProjectVariableInfo = BALVariables.GetProjectVariable("APPINIT", "APPINIT", "MAXDUPSEMPLEO")
            If Not tmp Is Nothing Then
              Return tmp.NumeroValue
            Else
              Return Nothing
            End If
          Case CLS_EnvironmentVariables.eVariable.MAXDUPSTITULO

            Dim tmp As CLS_ProjectVariableInfo = BALVariables.GetProjectVariable("APPINIT", "APPINIT", "MAXDUPSTITULO")
            If Not tmp Is Nothing Then
              Return tmp.NumeroValue
            Else
              Return Nothing
            End If
        End Select
        Return Nothing
      Else
        Return CLS_EnvironmentVariables.GetEnvironmentVariableValue(Variable)
      End If
    Catch ex As Exception
      ' Callers receive a plain Exception whose message embeds the original message. The original
      ' exception object is not attached to it.
      Dim sMsg As String = String.Format("Error al obtener el valor de la Variable de Ambiente." & vbCrLf & "{0}", ex.Message)
      Console.WriteLine(sMsg)
      Throw New Exception(sMsg)
    End Try
  End Function

End Class

End Namespace
