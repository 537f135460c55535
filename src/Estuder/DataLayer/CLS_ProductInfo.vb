Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace Estuder.DataLayer

    ''' <summary>
    ''' The version record of the installed product (table ProductInfo, one row).
    ''' </summary>
    Public Class CLS_ProductInfo

        Private Const TableName As String = "ProductInfo"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The stored record, or a new one (Id 0) while none is stored.</summary>
        Public Function GetEntityObject() As EntityObjects.CLS_ProductInfo
            Return If(SQLFunctions.FindBy(TableName, New EntityObjects.CLS_ProductInfo, ConnectionString).FirstOrDefault(), New EntityObjects.CLS_ProductInfo)
        End Function

        ''' <summary>Returns the new Id, which it also sets on the record.</summary>
        Public Function Insert(ProductInfo As EntityObjects.CLS_ProductInfo) As Integer
            Return SQLFunctions.Insert(TableName, ProductInfo, "Id", ConnectionString)
        End Function

        Public Function Update(ProductInfo As EntityObjects.CLS_ProductInfo) As Integer
            Return SQLFunctions.Update(TableName, ProductInfo, "Id", ConnectionString)
        End Function

    End Class

End Namespace
