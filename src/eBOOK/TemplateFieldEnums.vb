Namespace eBook

    ''' <summary>Record data types that a general field's F_Obs code names.</summary>
    Public Enum enumTipoDatoExpediente
        TDE_Perfil = 2
        TDE_ANIO = 3
    End Enum

    ''' <summary>Script kinds of the extended template fields.</summary>
    Public Enum enumTypeScripts
        TS_ScriptsExtended
    End Enum

    ''' <summary>Kinds of the numeric template fields.</summary>
    Public Enum enumTypeTemplateField
        TTF_ReadNumber
    End Enum

End Namespace
