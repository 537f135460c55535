Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.BusinessLayer

    ''' <summary>
    ''' The options of the menu items (table MENU_FILE).
    ''' </summary>
    Public Class CLS_MENU_FILE

        Private Const KeyColumns As String = "Id, MenuId, ItemType"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' The option, or Nothing when there is none with that Id; without IncludeParameters only its
        ''' Id, MenuId and ItemType are read.
        ''' </summary>
        Public Function GetEntityObject(OptionId As Integer, IncludeParameters As Boolean) As CLS_MenuOptionInfo
            Dim table = SqlHelper.ExecuteDatatable("SELECT " & If(IncludeParameters, "*", KeyColumns) & " FROM MENU_FILE WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", OptionId))
            Return SQLFunctions.ToEntities(Of CLS_MenuOptionInfo)(table).FirstOrDefault
        End Function

        ''' <summary>Query by example over the options; without IncludeParameters only Id, MenuId and ItemType are read.</summary>
        Public Function FindBy(Filter As CLS_MenuOptionInfo, IncludeParameters As Boolean) As List(Of CLS_MenuOptionInfo)
            Return SQLFunctions.FindBy("MENU_FILE", Filter, ConnectionString, If(IncludeParameters, "*", KeyColumns))
        End Function

        ''' <summary>The first option of the menu item, or Nothing when it has none.</summary>
        Public Function GetMenuOption(MenuId As Integer) As CLS_MenuOptionInfo
            Dim table = SqlHelper.ExecuteDatatable("SELECT * FROM MENU_FILE WHERE MenuId = @MenuId ORDER BY Id", ConnectionString, New SqlParameter("@MenuId", MenuId))
            Return SQLFunctions.ToEntities(Of CLS_MenuOptionInfo)(table).FirstOrDefault
        End Function

    End Class

End Namespace
