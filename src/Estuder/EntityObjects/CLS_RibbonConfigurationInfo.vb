Namespace Estuder.EntityObjects

    ''' <summary>
    ''' A ribbon element (table RibbonConfiguration): a page, a group in a page, or an item in a
    ''' group that opens a menu item (MenuOptionId).
    ''' </summary>
    Public Class CLS_RibbonConfigurationInfo

        Public Enum eTypeItem
            Pages = 0
            Group = 1
            Item = 2
        End Enum

        Public Property Id As Integer
        Public Property ParentId As Integer
        Public Property Order As Integer
        Public Property ItemType As Integer
        Public Property Descripcion As String
        Public Property ProgramCode As String
        Public Property MenuOptionId As Integer
    End Class

End Namespace
