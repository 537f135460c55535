Namespace eBook.BusinessLayer

    Public Module Mod_Enums

        ''' <summary>Section of a book a field belongs to.</summary>
        Public Enum eSectionType
            eHeader
            eDetail
        End Enum

    End Module

End Namespace
