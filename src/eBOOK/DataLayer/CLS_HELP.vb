Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.DataLayer

    ''' <summary>
    ''' Helps (table TAB_EST).
    ''' </summary>
    Public Class CLS_HELP

        ''' <summary>
        ''' The table that the three methods pass to SQLFunctions, which maps its rows to and from
        ''' CLS_TabEstInfo.
        ''' </summary>
        Private Const TableName As String = "TAB_EST"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' When no connection string was set, the global system connection string is used.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' The filter object selects the rows, and each matching row is returned as a
        ''' CLS_TabEstInfo.
        ''' </summary>
        Public Function FindBy(ByVal Filter As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString)
        End Function

        Public Function Insert(ByVal Help As CLS_TabEstInfo) As Integer
            ' Id is named as the key column, and the result of SQLFunctions.Insert is returned
            ' unchanged.
            Return SQLFunctions.Insert(TableName, Help, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal Help As CLS_TabEstInfo) As Integer
            ' The row to rewrite is found by Help.Id.
            Return SQLFunctions.Update(TableName, Help, "Id", ConnectionString)
        End Function

    End Class

End Namespace
