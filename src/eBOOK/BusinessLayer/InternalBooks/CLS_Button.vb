Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>The process buttons of the programs (table Buttons).</summary>
    Public Class CLS_Button

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>Query by example: filters on the properties that differ from a new instance.</summary>
        Public Function FindBy(ByVal Criteria As CLS_ButtonInfo) As List(Of CLS_ButtonInfo)
            Return SQLFunctions.FindBy("Buttons", Criteria, ConnectionString)
        End Function

    End Class

End Namespace
