Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL

Namespace Estuder.DataLayer

    ''' <summary>
    ''' The catalogue of the session variables each module reads or writes (table SESS_VARS_CAT).
    ''' </summary>
    Public Class CLS_SESS_VARS_CAT

        Private Const TableName As String = "SESS_VARS_CAT"

        ''' <summary>
        ''' The class is both the row type and the findBy filter, so these properties carry the
        ''' values a search matches on.
        ''' </summary>
        Public Property Module_Name As String
        Public Property Var_Mode As String
        Public Property Var_Name As String
        Public Property Var_Desc As String
        Public Property Var_Type As String
        Public Property Create_Date As Date

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The variables matching the filter's set properties.</summary>
        Public Shared Function findBy(Filter As CLS_SESS_VARS_CAT) As CLS_SESS_VARS_CAT()
            ' Shared, so the database is the one the filter's own ConnectionString names, or the
            ' global setting when that is Nothing; Filter must not be Nothing.
            Return SQLFunctions.FindBy(TableName, Filter, Filter.ConnectionString).ToArray
        End Function

    End Class

End Namespace
