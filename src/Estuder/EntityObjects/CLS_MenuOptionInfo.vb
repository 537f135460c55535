Namespace Estuder.EntityObjects

    ''' <summary>
    ''' The option a menu item runs (table MENU_FILE): its type (EXEC02), parameters and the object
    ''' it points at.
    ''' </summary>
    Public Class CLS_MenuOptionInfo
        Public Property Id As Integer
        Public Property MenuId As Integer
        Public Property ItemType As Integer
        Public Property ShortDescription As String
        Public Property LongDescription As String
        Public Property Parameters As String
        Public Property FileFullPath As String
    End Class

End Namespace
