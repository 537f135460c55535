Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>Tabs of the integration screens (table IntegradorPestanas).</summary>
    Public Class CLS_IntegradorPestanasDAL

        ''' <summary>
        ''' Every call below hands this name to SQLFunctions, so the class only reads and writes
        ''' IntegradorPestanas.
        ''' </summary>
        Private Const TableName As String = "IntegradorPestanas"

        ''' <summary>
        ''' Stays Nothing until a caller sets ConnectionString, which means the system connection is
        ''' used.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Evaluated on each call, so only a Nothing value falls back to the system
                ' connection string.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Public Function FindBy(ByVal Filter As CLS_IntegradorPestanasInfo) As List(Of CLS_IntegradorPestanasInfo)
            ' The Filter entity goes whole to SQLFunctions.FindBy; which of its values become
            ' conditions is decided there.
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString)
        End Function

        Public Function Insert(ByVal Pestana As CLS_IntegradorPestanasInfo) As Integer
            ' "Id" names the key column for SQLFunctions; Update passes the same one.
            Return SQLFunctions.Insert(TableName, Pestana, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal Pestana As CLS_IntegradorPestanasInfo) As Integer
            Return SQLFunctions.Update(TableName, Pestana, "Id", ConnectionString)
        End Function

    End Class

End Namespace
