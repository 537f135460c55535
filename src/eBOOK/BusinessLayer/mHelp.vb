Namespace eBook.BusinessLayer

    ''' <summary>Texts of the business-layer messages, looked up by key as in a resource file.</summary>
    Public Module mHelp

        ''' <summary>Nothing for an unknown key.</summary>
        Public Function GetString(ByVal Key As String) As String
            Select Case Key
                Case "CLS_Common_BAL_ErrorObjetoEntidadNull" : Return "No se ha definido el objeto de la entidad "
                Case "CLS_Common_BAL_ErrorMetodoSave" : Return "No se pudo guardar el registro. {0}"
            End Select
            Return Nothing
        End Function

    End Module

End Namespace
