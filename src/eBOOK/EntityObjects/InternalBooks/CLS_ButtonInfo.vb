Namespace eBook.EntityObjects.InternalBooks

    ''' <summary>A process button of a program (table Buttons), optionally on one of its sections.</summary>
    Public Class CLS_ButtonInfo

        Public Enum eProgramName
            eIntegratorConfig
        End Enum

        Public Enum eSectionProgramName
            eImpuestos_Agrupaciones
        End Enum

        Public Enum eCommandType
            CommandButton
        End Enum

        Public Property Id As Integer
        Public Property ProgramName As String
        Public Property ProgramSectionName As String
        Public Property IdConfiguracion As Integer
        Public Property Code As String
        Public Property Prompt As String

    End Class

End Namespace
