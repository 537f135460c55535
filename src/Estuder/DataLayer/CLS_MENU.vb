Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.DataLayer

    ''' <summary>
    ''' The Estuder menu items (table MENU); ProgramCode names the program (satellite) an item belongs to.
    ''' </summary>
    Public Class CLS_MENU

        Private Const TableName As String = "MENU"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Removes the items of the program; returns how many.</summary>
        Public Function DeleteSatelliteMenu(ByVal ProgramCode As String) As Integer
            Return SqlHelper.ExecuteNonQuery("DELETE FROM MENU WHERE ProgramCode = @ProgramCode", ConnectionString, New SqlParameter("@ProgramCode", ProgramCode))
        End Function

        ''' <summary>The item; an empty one (Id 0) when there is none with that Id.</summary>
        Public Function GetEntityObject(ByVal MenuId As Integer) As CLS_MenuInfo
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM MENU WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", MenuId))
            Return If(SQLFunctions.ToEntities(Of CLS_MenuInfo)(table).FirstOrDefault, New CLS_MenuInfo)
        End Function

        ''' <summary>The Id of the item with the same parent and code, 0 when there is none.</summary>
        Public Function GetId(ByVal Item As CLS_MenuInfo) As Integer
            Return CInt(SqlHelper.ExecuteScalar("SELECT ISNULL(MIN(Id), 0) FROM MENU WHERE ParentId = @ParentId AND Code = @Code", ConnectionString,
                New SqlParameter("@ParentId", Item.ParentId), New SqlParameter("@Code", If(Item.Code, String.Empty))))
        End Function

        ''' <summary>The item's program code, an empty string when it has none.</summary>
        Public Function FindProgramCodeItem(ByVal ItemId As Integer) As String
            Return Convert.ToString(SqlHelper.ExecuteScalar("SELECT ProgramCode FROM MENU WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", ItemId)))
        End Function

        ''' <summary>How many items belong to the program.</summary>
        Public Function ExistProgramCode(ByVal ProgramCode As String) As Integer
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM MENU WHERE ProgramCode = @ProgramCode", ConnectionString, New SqlParameter("@ProgramCode", ProgramCode)))
        End Function

        ''' <summary>Adds the item (Id 0) or rewrites it, then its option when given (under the item); returns the item's Id.</summary>
        Public Function SaveItem(ByVal Item As CLS_MenuInfo, ByVal MenuOption As CLS_MenuOptionInfo) As Integer
            If Item.Id > 0 Then SQLFunctions.Update(TableName, Item, "Id", ConnectionString) Else SQLFunctions.Insert(TableName, Item, "Id", ConnectionString)
            If MenuOption IsNot Nothing Then
                MenuOption.MenuId = Item.Id
                If MenuOption.Id > 0 Then SQLFunctions.Update("MENU_FILE", MenuOption, "Id", ConnectionString) Else SQLFunctions.Insert("MENU_FILE", MenuOption, "Id", ConnectionString)
            End If
            Return Item.Id
        End Function

        ''' <summary>Removes every item whose Id is not in the list (of the program, when given), with its options.</summary>
        Public Sub RemoveMissingItem(ByVal ProgramCode As String, ByVal ListItems As List(Of Integer))
            Dim parameters As New List(Of SqlParameter) From {New SqlParameter("@ProgramCode", If(ProgramCode, CObj(DBNull.Value)))}
            Dim names = ListItems.Select(Function(v, i) "@v" & i).ToList
            parameters.AddRange(ListItems.Select(Function(v, i) New SqlParameter("@v" & i, v)))
            SqlHelper.ExecuteNonQuery("DELETE FROM MENU WHERE (@ProgramCode IS NULL OR ProgramCode = @ProgramCode) AND Id NOT IN (" & String.Join(", ", names) & ")", ConnectionString, parameters.ToArray)
            SqlHelper.ExecuteNonQuery("DELETE FROM MENU_FILE WHERE MenuId NOT IN (SELECT Id FROM MENU)", ConnectionString)
        End Sub

    End Class

End Namespace
