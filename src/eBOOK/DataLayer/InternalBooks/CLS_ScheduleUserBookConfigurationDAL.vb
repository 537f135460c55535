Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Reflection
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' The agenda settings: the one row of the header table of the book iScheduleUserConfig. Each
    ''' setting is the column m_ followed by its property name; colours are kept as Color.ToArgb.
    ''' </summary>
    Public Class CLS_ScheduleUserBookConfigurationDAL

        Private Const BookName As String = "iScheduleUserConfig"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Falls back to the global book connection string, not the system one the other
                ' configuration classes use.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.CONN_STRING_BOOK)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function TableName() As String
            ' The table name lookup is not given this object's connection string.
            Return String.Format("[{0}]", New CLS_MAESTRA().GetHeaderTableName(BookName))
        End Function

        Private Shared Function Settings() As PropertyInfo()
            ' Every public property of the settings type is a setting and needs a column named m_
            ' plus its name. GetEntityObject, Insert and Update all walk this same list.
            Return GetType(CLS_ScheduleUserConfigurationInfo).GetProperties()
        End Function

        ''' <summary>The settings of the first row; Nothing when the table has none.</summary>
        Public Function GetEntityObject() As CLS_ScheduleUserConfigurationInfo
            ' TOP 1 by ID reads the row with the lowest ID, the same row Update rewrites.
            Dim table As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 * FROM {0} ORDER BY ID", TableName), ConnectionString)
            If table.Rows.Count = 0 Then Return Nothing
            Dim info As New CLS_ScheduleUserConfigurationInfo
            For Each p As PropertyInfo In Settings()
                ' A property with no matching column makes this row lookup throw.
                Dim value As Object = table.Rows(0)("m_" & p.Name)
                ' A NULL column leaves the property at its default.
                If IsDBNull(value) Then Continue For
                ' Colours are rebuilt through FromArgb from the stored Int32. Any other value is
                ' converted to the property's type with CTypeDynamic.
                p.SetValue(info, If(p.PropertyType Is GetType(Color), Color.FromArgb(CInt(value)), CTypeDynamic(value, p.PropertyType)))
            Next
            Return info
        End Function

        Private Shared Function Parameters(ByVal Info As CLS_ScheduleUserConfigurationInfo) As SqlParameter()
            ' The inverse of the read: colours go as ToArgb integers, Nothing goes as DBNull, and
            ' anything else goes as it is.
            Return Settings().Select(Function(p) New SqlParameter("@m_" & p.Name, If(TypeOf p.GetValue(Info) Is Color, CType(p.GetValue(Info), Color).ToArgb, If(p.GetValue(Info), DBNull.Value)))).ToArray
        End Function

        ''' <summary>Adds the settings row; returns its Id.</summary>
        Public Function Insert(ByVal Info As CLS_ScheduleUserConfigurationInfo) As Integer
            ' Column and parameter lists come from the same names in the same order. For example,
            ' settings A and B give (m_A, m_B) VALUES (@m_A, @m_B).
            Dim names = Settings().Select(Function(p) "m_" & p.Name).ToArray
            ' Nothing here checks for an existing row. A second insert adds a row that
            ' GetEntityObject and Update, both keyed on the lowest ID, never reach.
            Return CInt(SqlHelper.ExecuteScalar(String.Format("INSERT INTO {0} ({1}) VALUES (@{2}); SELECT SCOPE_IDENTITY()", TableName, String.Join(", ", names), String.Join(", @", names)),
                                                ConnectionString, Parameters(Info)))
        End Function

        ''' <summary>Rewrites the first row; returns the rows changed.</summary>
        Public Function Update(ByVal Info As CLS_ScheduleUserConfigurationInfo) As Integer
            Dim sets = Settings().Select(Function(p) String.Format("m_{0} = @m_{0}", p.Name))
            ' MIN(ID) picks the row GetEntityObject reads. On an empty table MIN gives NULL,
            ' nothing matches and 0 comes back.
            Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET {1} WHERE ID = (SELECT MIN(ID) FROM {0})", TableName, String.Join(", ", sets)), ConnectionString, Parameters(Info))
        End Function

    End Class

End Namespace
