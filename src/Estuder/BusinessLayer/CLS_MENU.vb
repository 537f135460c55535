Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Estuder.BusinessLayer

    ''' <summary>
    ''' The Estuder menu.
    ''' </summary>
    Public Class CLS_MENU

        Private ReadOnly mdl As New DataLayer.CLS_MENU

        Public Property ConnectionString As String
            Get
                Return mdl.ConnectionString
            End Get
            Set(value As String)
                mdl.ConnectionString = value
            End Set
        End Property

        ''' <summary>Removes the menu items of the satellite (its program code); returns how many.</summary>
        Public Function DeleteSatelliteMenu(ByVal ProgramCode As String) As Integer
            Try
                Return mdl.DeleteSatelliteMenu(ProgramCode)
            Catch ex As Exception
                Dim msg As String = String.Format("Error al eliminar el menú del satélite {0}: {1}", ProgramCode, ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>The item; an empty one (Id 0) when there is none with that Id.</summary>
        Public Function GetEntityObject(ByVal MenuId As Integer) As CLS_MenuInfo
            Return mdl.GetEntityObject(MenuId)
        End Function

        ''' <summary>The Id of the stored item with the same parent and code, 0 when there is none.</summary>
        Public Function GetEntityObject(ByVal Item As CLS_MenuInfo) As Integer
            Return mdl.GetId(Item)
        End Function

        Public Function FindProgramCodeItem(ByVal ItemId As Integer) As String
            Return mdl.FindProgramCodeItem(ItemId)
        End Function

        ''' <summary>How many items belong to the program.</summary>
        Public Function ExistProgramCode(ByVal ProgramCode As String) As Integer
            Return mdl.ExistProgramCode(ProgramCode)
        End Function

        ''' <summary>Adds the item (Id 0) or rewrites it, then its option when given; returns the item's Id.</summary>
        Public Function SaveItem(ByVal Item As CLS_MenuInfo, ByVal MenuOption As CLS_MenuOptionInfo) As Integer
            Try
                Return mdl.SaveItem(Item, MenuOption)
            Catch ex As Exception
                Dim msg As String = String.Format("Error al guardar el elemento del menú: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>Removes every item whose Id is not in the list, with its options.</summary>
        Public Sub RemoveMissingItem(ByVal ListItems As List(Of Integer))
            mdl.RemoveMissingItem(Nothing, ListItems)
        End Sub

        ''' <summary>Removes the program's items whose Id is not in the list, with their options.</summary>
        Public Sub RemoveMissingItem(ByVal ProgramCode As String, ByVal ListItems As List(Of Integer))
            mdl.RemoveMissingItem(ProgramCode, ListItems)
        End Sub

    End Class

End Namespace
