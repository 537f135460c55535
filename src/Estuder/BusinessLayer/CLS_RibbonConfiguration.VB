Namespace Estuder.BusinessLayer
Public Class CLS_RibbonConfiguration
    Private ribbonDataLayer As New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_RibbonConfiguration
    Public Function GetSimpleTable() As DataTable
        Return ribbonDataLayer.GetSimpleTable
    End Function
    Public Function GetUnassignedOptionMenu() As DataTable
        Return ribbonDataLayer.GetUnassignedOptionMenu
    End Function
    Public Function GetOptionMenu() As DataTable
        Return ribbonDataLayer.GetOptionMenu
    End Function
    Public Function PageAlreadyExists(PageName As String) As Boolean
        Return ribbonDataLayer.PageAlreadyExists(PageName)
    End Function
    Public Function GetMenuOptionId(OptionName As String, Menu As DataTable) As Integer
        If (Not Menu Is Nothing) AndAlso Menu.Rows.Count > 0 Then
            Dim adoRow() As DataRow = Menu.Select(String.Format(ea.aox(1960342466), Menu.Columns(1).ColumnName, OptionName), String.Empty, DataViewRowState.CurrentRows)
            If (Not adoRow Is Nothing) AndAlso adoRow.Length > 0 Then
                Return adoRow(0).Item(0)
            End If
        End If
    End Function
    Public Function CreateRibbonPageOptions(PageName As String, OptionNames As List(Of String), ProgramCode As String) As Boolean
        If (Not OptionNames Is Nothing) AndAlso OptionNames.Count > 0 Then
            If Not PageAlreadyExists(PageName) Then
                Dim iParent As Integer = InsertParent(New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With {.Descripcion = PageName, .ItemType = EntityObjects.CLS_RibbonConfigurationInfo.eTypeItem.Pages, .ParentId = 0, .ProgramCode = ProgramCode})
                Dim iChild As Integer = InsertParent(New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With {.Descripcion = PageName, .ItemType = EntityObjects.CLS_RibbonConfigurationInfo.eTypeItem.Group, .ParentId = iParent, .ProgramCode = ProgramCode})
                Dim dtOptionMenu As DataTable = GetOptionMenu()
                Dim index As Integer = 0
                For Each OptionName As String In OptionNames
                    Dim iOptionId As Integer = GetMenuOptionId(OptionName, dtOptionMenu)
                    If iOptionId > 0 Then
                        InsertChild(New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With {.Descripcion = OptionName, .ItemType = EntityObjects.CLS_RibbonConfigurationInfo.eTypeItem.Item, .MenuOptionId = iOptionId, .Order = index, .ParentId = iChild, .ProgramCode = ProgramCode})
                        index += 1 'Incrementar el índice
                    End If
                Next
            End If
            Return True
        End If
    End Function
    Public Function InsertChild(RibbonConfigurationInfo As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo) As Integer
        Return ribbonDataLayer.InsertChild(RibbonConfigurationInfo)
    End Function

    Public Function InsertParent(RibbonConfigurationInfo As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo) As Integer
        Return ribbonDataLayer.InsertParent(RibbonConfigurationInfo)
    End Function
    Public Function GetPageConfiguration(PageName As String, Optional ProgramCode As String = Nothing)
        Return ribbonDataLayer.GetPageConfiguration(PageName, ProgramCode)
    End Function
    Public Function RibbonAddPage(PageName As String, ProgramCode As String) As Integer
        Dim oRibbonConfigurationInfo As New EntityObjects.CLS_RibbonConfigurationInfo
        With oRibbonConfigurationInfo
            .Descripcion = PageName
            .ParentId = 0
            .Order = 0
            .ItemType = EntityObjects.CLS_RibbonConfigurationInfo.eTypeItem.Pages
            .ProgramCode = ProgramCode
            .Id = ribbonDataLayer.RibbonGetElementId(.ProgramCode, .ItemType, .Descripcion, .ParentId)
            If .Id <= 0 Then
                .Id = InsertParent(oRibbonConfigurationInfo)
            End If
        End With
        Return oRibbonConfigurationInfo.Id
    End Function
    Public Function RibbonAddGroup(PageId As Integer, Order As Integer, GroupName As String, ProgramCode As String) As Integer
        Dim oRibbonConfigurationInfo As New EntityObjects.CLS_RibbonConfigurationInfo
        With oRibbonConfigurationInfo
            .Descripcion = GroupName
            .ParentId = PageId
            .Order = Order
            .ItemType = EntityObjects.CLS_RibbonConfigurationInfo.eTypeItem.Group
            .ProgramCode = ProgramCode
            .Id = ribbonDataLayer.RibbonGetElementId(.ProgramCode, .ItemType, .Descripcion, .ParentId)
        End With
        If oRibbonConfigurationInfo.Id <= 0 Then
            oRibbonConfigurationInfo.Id = InsertParent(oRibbonConfigurationInfo)
        Else
            Dim savedOrder As Integer = ribbonDataLayer.RibbonGetFieldValue(oRibbonConfigurationInfo.Id, ea.aox(1960342480))
            ' Verificar si el nuevo orden es diferente del orden guardado
            If oRibbonConfigurationInfo.Order <> savedOrder Then
                ' Actualizar el orden del grupo si ha cambiado
                ribbonDataLayer.RibbonUpdateOrder(oRibbonConfigurationInfo.Id, oRibbonConfigurationInfo.Order)
            End If
        End If
        Return oRibbonConfigurationInfo.Id
    End Function
    Public Sub RibbonAddItems(GroupId As Integer, MenuOptions As List(Of String), ProgramCode As String)
        Dim oRibbonConfigurationInfo As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
        Dim Order As Integer = 0
        For Each MenuOption As String In MenuOptions
            oRibbonConfigurationInfo = New EntityObjects.CLS_RibbonConfigurationInfo
            With oRibbonConfigurationInfo
                .MenuOptionId = ribbonDataLayer.GetOptionMenu(MenuOption, ProgramCode)
                .Descripcion = MenuOption
                .ItemType = EntityObjects.CLS_RibbonConfigurationInfo.eTypeItem.Item
                .Order = Order
                .ParentId = GroupId
                .ProgramCode = ProgramCode
                .Id = ribbonDataLayer.RibbonGetElementId(.ProgramCode, .ItemType, .Descripcion, .ParentId)
            End With
            If oRibbonConfigurationInfo.Id <= 0 Then
                oRibbonConfigurationInfo.Id = InsertChild(oRibbonConfigurationInfo)
            Else
                Dim savedOrder As Integer = ribbonDataLayer.RibbonGetFieldValue(oRibbonConfigurationInfo.Id, ea.aox(1960342480))
                ' Verificar si el nuevo orden es diferente del orden guardado
                If oRibbonConfigurationInfo.Order <> savedOrder Then
                    ' Actualizar el orden del grupo si ha cambiado
                    ribbonDataLayer.RibbonUpdateOrder(oRibbonConfigurationInfo.Id, oRibbonConfigurationInfo.Order)
                End If
            End If
            Order += 1
        Next
    End Sub
    Public Sub RibbonRemoveEmptyGroups(PageId As Integer)
        ribbonDataLayer.RibbonRemoveEmptyGroups(PageId)
    End Sub
    Public Sub RibbonRemoveMissingItems(GroupId As Integer, CurrentOptionsList As List(Of String))
        ribbonDataLayer.RibbonRemoveMissingItems(GroupId, CurrentOptionsList)
    End Sub
    Public Sub RibbonFixGroupProgramCode(PageId As Integer, ProgramCode As String)
        ribbonDataLayer.RibbonFixGroupProgramCode(PageId, ProgramCode)
    End Sub
    Public Sub RibbonCleanObsoleteGroup(PageId As Integer, GroupName As String, ProgramCode As String)
        Dim oRibbonConfigurationInfo As New EntityObjects.CLS_RibbonConfigurationInfo
        With oRibbonConfigurationInfo
            .Descripcion = GroupName
            .ItemType = EntityObjects.CLS_RibbonConfigurationInfo.eTypeItem.Group
            .ParentId = PageId
            .Order = 9999
            .ProgramCode = ProgramCode
            .Id = ribbonDataLayer.RibbonGetElementId(.ProgramCode, .ItemType, .Descripcion, .ParentId)
        End With
        If oRibbonConfigurationInfo.Id > 0 Then
            RibbonRemoveMissingItems(oRibbonConfigurationInfo.Id, Nothing)
            ribbonDataLayer.RibbonUpdateOrder(oRibbonConfigurationInfo.Id, oRibbonConfigurationInfo.Order)
        End If
    End Sub
    Public Function RibbonGetElementById(Id As Integer) As EntityObjects.CLS_RibbonConfigurationInfo
        Try
            Return ribbonDataLayer.RibbonGetElementById(Id)
        Catch ex As Exception
            Throw New Exception(String.Format(ea.aox(1960342500), ex.Message))
        End Try
    End Function
    Public Function RibbonGetElementId(RibbonConfigurationInfo As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo) As Integer
        Try
            With RibbonConfigurationInfo
                Return ribbonDataLayer.RibbonGetElementId(.ProgramCode, .ItemType, .Descripcion, .ParentId)
            End With
        Catch ex As Exception
            Throw New Exception(String.Format(ea.aox(1960342276), ex.Message))
        End Try
    End Function
    Public Function FindProgramCodeItem(ItemId As Integer) As String
        Try
            Return ribbonDataLayer.FindProgramCodeItem(ItemId)
        Catch ex As Exception
            Throw New Exception(String.Format(ea.aox(1960341636), ex.Message))
        End Try
    End Function
    Public Function SaveParents(RibbonConfigurationInfo As EntityObjects.CLS_RibbonConfigurationInfo) As Integer
        Try
            If (Not RibbonConfigurationInfo Is Nothing) Then
                If RibbonConfigurationInfo.Id > 0 Then

                    Return ribbonDataLayer.UpdateParent(RibbonConfigurationInfo)
                Else
                    Return ribbonDataLayer.InsertParent(RibbonConfigurationInfo)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(ea.aox(1960342310), ex.Message))
        End Try
    End Function
    Public Function SaveChild(RibbonConfigurationInfo As EntityObjects.CLS_RibbonConfigurationInfo) As Integer
        Try
            If RibbonConfigurationInfo.Id > 0 Then
                Return ribbonDataLayer.UpdateChild(RibbonConfigurationInfo)
            Else
                Return InsertChild(RibbonConfigurationInfo)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(ea.aox(1960342326), ex.Message))
        End Try
    End Function
    Public Sub RibbonRemoveItems(ListItems As List(Of Integer))
        Try
            If ListItems IsNot Nothing AndAlso ListItems.Count > 0 Then
                ribbonDataLayer.RibbonRemoveItems(ListItems)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(ea.aox(1960342337), ex.Message))
        End Try
    End Sub
    Public Sub RibbonRemoveItems(PrograCode As String, ListItems As List(Of Integer))
        Try
            If ListItems IsNot Nothing AndAlso ListItems.Count > 0 Then
                ribbonDataLayer.RibbonRemoveItems(PrograCode, ListItems)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format(ea.aox(1960342337), ex.Message))
        End Try
    End Sub
    Public Sub RibbonRemoveEmtyPagesAndGroups()
        Try
            ribbonDataLayer.RibbonRemoveEmtyPagesAndGroups()
        Catch ex As Exception
            Throw New Exception(String.Format(ea.aox(1960342372), ex.Message))
        End Try
    End Sub

End Class
End Namespace
