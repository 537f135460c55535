Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>Integration screens (table IntegradorConfig).</summary>
    Public Class CLS_IntegradorConfigDAL

        ''' <summary>
        ''' Every call below hands this name to SQLFunctions, so the class only reads and writes
        ''' IntegradorConfig.
        ''' </summary>
        Private Const TableName As String = "IntegradorConfig"

        ''' <summary>
        ''' Stays Nothing until a caller sets ConnectionString, which means the system connection is
        ''' used.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Read on each call, so only a Nothing value falls back to the system connection
                ' string.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' The Filter entity goes whole to SQLFunctions.FindBy; which of its values become
        ''' conditions is decided there.
        ''' </summary>
        Public Function FindBy(ByVal Filter As CLS_IntegradorConfigInfo) As List(Of CLS_IntegradorConfigInfo)
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString)
        End Function

        Public Function Insert(ByVal Integrador As CLS_IntegradorConfigInfo) As Integer
            ' "Id" names the key column for SQLFunctions; Update passes the same one.
            Return SQLFunctions.Insert(TableName, Integrador, "Id", ConnectionString)
        End Function

        Public Function Update(ByVal Integrador As CLS_IntegradorConfigInfo) As Integer
            Return SQLFunctions.Update(TableName, Integrador, "Id", ConnectionString)
        End Function

    End Class

End Namespace
