Namespace Estuder.EntityObjects

    ''' <summary>
    ''' A menu item (table MENU): its place in the tree (ParentId, Code) and the program
    ''' (satellite) it belongs to; its options are in MENU_FILE.
    ''' </summary>
    Public Class CLS_MenuInfo
        Public Property Id As Integer
        Public Property ParentId As Integer
        Public Property Code As String
        Public Property ProgramCode As String
        Public Property IsActive As Boolean
    End Class

End Namespace
