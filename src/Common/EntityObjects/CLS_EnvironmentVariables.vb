Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace Common.EntityObjects

    ''' <summary>
    ''' Environment variables a template filter can compare with. 0 is no variable.
    ''' </summary>
    Public Class CLS_EnvironmentVariables

        Public Enum eVariable
            Active_Proyect_Txt = 1
            Active_Library_Txt
            MAXDUPSEMPLEO
            MAXDUPSTITULO
        End Enum

        ''' <summary>The variable's value in the environment variable store; Nothing when it has none.</summary>
        Public Shared Function GetEnvironmentVariableValue(ByVal Variable As eVariable) As Object
            Return New CLS_EnvironmentVariablesDAL().GetValue(Variable.ToString)
        End Function

    End Class

End Namespace
