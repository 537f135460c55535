Namespace eBook.BusinessLayer

    Public Module Mod_MsgErr

        ''' <summary>
        ''' It has no placeholder, so it is used as is, unlike Err_LogTransError2 just below.
        ''' </summary>
        Public Const Err_LogTransError1 As String = "No se ha definido la información de la bitácora a guardar."
        ''' <summary>{0}: the error's message.</summary>
        Public Const Err_LogTransError2 As String = "Error al guardar la bitácora de transacciones: {0}"
        ''' <summary>
        ''' This text and Err_Fill both carry a {0} slot and must go through String.Format before
        ''' being shown.
        ''' </summary>
        Public Const Err_UpdateTable As String = "Error al actualizar la tabla del libro: {0}"
        Public Const Err_Fill As String = "Error al cargar la tabla del libro: {0}"
        ''' <summary>
        ''' These are fixed texts with no arguments.
        ''' </summary>
        Public Const Err_BookStructNoIdent As String = "La estructura del libro no tiene código de identificación."
        Public Const Err_BookStructNoInfo As String = "La estructura del libro no tiene la información del libro o su nombre."

    End Module

End Namespace
