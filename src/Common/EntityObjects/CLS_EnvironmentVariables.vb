Namespace Common.EntityObjects

    ''' <summary>
    ''' Environment variables a template filter can compare with.
    ''' </summary>
    Public Class CLS_EnvironmentVariables

        Public Enum eVariable
            Active_Proyect_Txt
            Active_Library_Txt
            MAXDUPSEMPLEO
            MAXDUPSTITULO
        End Enum

    End Class

End Namespace
