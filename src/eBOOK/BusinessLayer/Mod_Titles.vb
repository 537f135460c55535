Namespace eBook.BusinessLayer

    Public Module Mod_Titles

        ''' <summary>{0}: description (or name) of the book.</summary>
        Public Const Str_VerifyingBook As String = "Verificando el libro {0}..."

    End Module

End Namespace
