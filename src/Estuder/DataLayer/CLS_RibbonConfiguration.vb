Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.DataLayer

    ''' <summary>
    ''' The ribbon layout (table RibbonConfiguration): pages (ItemType 0), their groups (1) and the
    ''' groups' items (2), each item opening a menu item through its option (MENU_FILE).
    ''' </summary>
    Public Class CLS_RibbonConfiguration

        Private Const TableName As String = "RibbonConfiguration"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Public Function GetSimpleTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Id, ParentId, [Order], ItemType, Descripcion AS Description, ProgramCode, MenuOptionId FROM RibbonConfiguration ORDER BY ParentId, [Order]", ConnectionString)
        End Function

        ''' <summary>Menu items (Id) and their option names not yet placed on the ribbon.</summary>
        Public Function GetUnassignedOptionMenu() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT MenuId AS Id, ShortDescription FROM MENU_FILE WHERE MenuId NOT IN (SELECT MenuOptionId FROM RibbonConfiguration WHERE ItemType = 2) ORDER BY ShortDescription", ConnectionString)
        End Function

        ''' <summary>Menu items (Id) and their option names.</summary>
        Public Function GetOptionMenu() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT MenuId AS Id, ShortDescription FROM MENU_FILE ORDER BY ShortDescription", ConnectionString)
        End Function

        ''' <summary>The menu item of the program whose option has that name, 0 when there is none.</summary>
        Public Function GetOptionMenu(MenuOption As String, ProgramCode As String) As Integer
            Dim value = SqlHelper.ExecuteScalar("SELECT f.MenuId FROM MENU_FILE f INNER JOIN MENU m ON m.Id = f.MenuId WHERE f.ShortDescription = @MenuOption AND m.ProgramCode = @ProgramCode", ConnectionString,
                New SqlParameter("@MenuOption", MenuOption), New SqlParameter("@ProgramCode", ProgramCode))
            Return If(value Is Nothing OrElse IsDBNull(value), 0, CInt(value))
        End Function

        Public Function PageAlreadyExists(PageName As String) As Boolean
            Return CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM RibbonConfiguration WHERE ItemType = 0 AND Descripcion = @PageName", ConnectionString, New SqlParameter("@PageName", PageName))) > 0
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function InsertParent(Info As CLS_RibbonConfigurationInfo) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function InsertChild(Info As CLS_RibbonConfigurationInfo) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the element's Id.</summary>
        Public Function UpdateParent(Info As CLS_RibbonConfigurationInfo) As Integer
            SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
            Return Info.Id
        End Function

        ''' <summary>Returns the element's Id.</summary>
        Public Function UpdateChild(Info As CLS_RibbonConfigurationInfo) As Integer
            SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
            Return Info.Id
        End Function

        ''' <summary>The groups of the page (of the program, when given) with their items, in order.</summary>
        Public Function GetPageConfiguration(PageName As String, ProgramCode As String) As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT g.Id AS GroupId, g.Descripcion AS GroupName, g.[Order] AS GroupOrder, i.Id AS ItemId, i.Descripcion AS ItemName, i.[Order] AS ItemOrder, i.MenuOptionId " &
                "FROM RibbonConfiguration p INNER JOIN RibbonConfiguration g ON g.ParentId = p.Id AND g.ItemType = 1 LEFT JOIN RibbonConfiguration i ON i.ParentId = g.Id AND i.ItemType = 2 " &
                "WHERE p.ItemType = 0 AND p.Descripcion = @PageName AND (@ProgramCode IS NULL OR p.ProgramCode = @ProgramCode) ORDER BY g.[Order], i.[Order]", ConnectionString,
                New SqlParameter("@PageName", PageName), New SqlParameter("@ProgramCode", If(ProgramCode, CObj(DBNull.Value))))
        End Function

        ''' <summary>The Id of the element, 0 when there is none.</summary>
        Public Function RibbonGetElementId(ProgramCode As String, ItemType As Integer, Descripcion As String, ParentId As Integer) As Integer
            Dim value = SqlHelper.ExecuteScalar("SELECT Id FROM RibbonConfiguration WHERE ISNULL(ProgramCode, '') = @ProgramCode AND ItemType = @ItemType AND Descripcion = @Descripcion AND ParentId = @ParentId", ConnectionString,
                New SqlParameter("@ProgramCode", If(ProgramCode, String.Empty)), New SqlParameter("@ItemType", ItemType), New SqlParameter("@Descripcion", Descripcion), New SqlParameter("@ParentId", ParentId))
            Return If(value Is Nothing OrElse IsDBNull(value), 0, CInt(value))
        End Function

        Public Function RibbonGetFieldValue(Id As Integer, FieldName As String) As Integer
            Return CInt(SqlHelper.ExecuteScalar(String.Format("SELECT [{0}] FROM RibbonConfiguration WHERE Id = @Id", FieldName), ConnectionString, New SqlParameter("@Id", Id)))
        End Function

        Public Sub RibbonUpdateOrder(Id As Integer, Order As Integer)
            SqlHelper.ExecuteNonQuery("UPDATE RibbonConfiguration SET [Order] = @Order WHERE Id = @Id", ConnectionString, New SqlParameter("@Order", Order), New SqlParameter("@Id", Id))
        End Sub

        ''' <summary>Removes the page's groups that hold no items.</summary>
        Public Sub RibbonRemoveEmptyGroups(PageId As Integer)
            SqlHelper.ExecuteNonQuery("DELETE FROM RibbonConfiguration WHERE ItemType = 1 AND ParentId = @PageId AND Id NOT IN (SELECT ParentId FROM RibbonConfiguration WHERE ItemType = 2)", ConnectionString, New SqlParameter("@PageId", PageId))
        End Sub

        ''' <summary>Removes the group's items whose names are not in the list; Nothing removes them all.</summary>
        Public Sub RibbonRemoveMissingItems(GroupId As Integer, CurrentOptionsList As List(Of String))
            Dim parameters As New List(Of SqlParameter) From {New SqlParameter("@GroupId", GroupId)}
            Dim notIn As String = If(CurrentOptionsList Is Nothing OrElse CurrentOptionsList.Count = 0, "", " AND Descripcion NOT IN (" & InList(CurrentOptionsList, parameters) & ")")
            SqlHelper.ExecuteNonQuery("DELETE FROM RibbonConfiguration WHERE ItemType = 2 AND ParentId = @GroupId" & notIn, ConnectionString, parameters.ToArray)
        End Sub

        ''' <summary>Gives the page's groups the program code.</summary>
        Public Sub RibbonFixGroupProgramCode(PageId As Integer, ProgramCode As String)
            SqlHelper.ExecuteNonQuery("UPDATE RibbonConfiguration SET ProgramCode = @ProgramCode WHERE ItemType = 1 AND ParentId = @PageId", ConnectionString, New SqlParameter("@ProgramCode", ProgramCode), New SqlParameter("@PageId", PageId))
        End Sub

        ''' <summary>The element, or Nothing when there is none with that Id.</summary>
        Public Function RibbonGetElementById(Id As Integer) As CLS_RibbonConfigurationInfo
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM RibbonConfiguration WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
            Return SQLFunctions.ToEntities(Of CLS_RibbonConfigurationInfo)(table).FirstOrDefault
        End Function

        ''' <summary>The element's program code, an empty string when it has none.</summary>
        Public Function FindProgramCodeItem(ItemId As Integer) As String
            Return Convert.ToString(SqlHelper.ExecuteScalar("SELECT ProgramCode FROM RibbonConfiguration WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", ItemId)))
        End Function

        ''' <summary>Removes every element whose Id is not in the list.</summary>
        Public Sub RibbonRemoveItems(ListItems As List(Of Integer))
            Dim parameters As New List(Of SqlParameter)
            SqlHelper.ExecuteNonQuery("DELETE FROM RibbonConfiguration WHERE Id NOT IN (" & InList(ListItems, parameters) & ")", ConnectionString, parameters.ToArray)
        End Sub

        ''' <summary>Removes the program's items whose Id is not in the list.</summary>
        Public Sub RibbonRemoveItems(ProgramCode As String, ListItems As List(Of Integer))
            Dim parameters As New List(Of SqlParameter) From {New SqlParameter("@ProgramCode", ProgramCode)}
            SqlHelper.ExecuteNonQuery("DELETE FROM RibbonConfiguration WHERE ItemType = 2 AND ProgramCode = @ProgramCode AND Id NOT IN (" & InList(ListItems, parameters) & ")", ConnectionString, parameters.ToArray)
        End Sub

        ''' <summary>Removes the groups without items, then the pages without groups.</summary>
        Public Sub RibbonRemoveEmtyPagesAndGroups()
            SqlHelper.ExecuteNonQuery("DELETE FROM RibbonConfiguration WHERE ItemType = 1 AND Id NOT IN (SELECT ParentId FROM RibbonConfiguration WHERE ItemType = 2)", ConnectionString)
            SqlHelper.ExecuteNonQuery("DELETE FROM RibbonConfiguration WHERE ItemType = 0 AND Id NOT IN (SELECT ParentId FROM RibbonConfiguration WHERE ItemType = 1)", ConnectionString)
        End Sub

        ''' <summary>Adds one parameter a value; returns their names for IN ( ).</summary>
        Private Shared Function InList(Of T)(Values As IEnumerable(Of T), Parameters As List(Of SqlParameter)) As String
            Dim names = Values.Select(Function(v, i) "@v" & i).ToList
            Parameters.AddRange(Values.Select(Function(v, i) New SqlParameter("@v" & i, v)))
            Return String.Join(", ", names)
        End Function

    End Class

End Namespace
