Namespace Estuder.EntityObjects

    ''' <summary>
    ''' An entry of the activity log (table Bitacora).
    ''' </summary>
    Public Class CLS_BitacoraInfo

        ''' <summary>
        ''' Members take 0, 1 and 2 in declaration order, so inserting or reordering one changes the
        ''' number behind each name.
        ''' </summary>
        Public Enum eType
            Agregar
            EJECUTAR_LISTA_TAREAS
            VencimientoProductoSNA
        End Enum

        Public Property Id As Integer
        Public Property CreationDate As Date
        Public Property LogType As eType
        Public Property Message As String
        Public Property ModuBita As String
        Public Property FormBita As String
        Public Property ElmtBita As String
        Public Property Version As String
        Public Property UsrNameBita As String
    End Class

End Namespace
