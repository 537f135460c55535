Imports System.Data.SqlClient
Imports System.Reflection
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Common.DataLayer.DataAccess.SQL

    ''' <summary>
    ''' Row mapping shared by the data-layer classes: a table's columns carry the names of its
    ''' entity's properties, and every value travels as a parameter.
    ''' </summary>
    Public Class SQLFunctions

        ''' <summary>
        ''' Maps entity classes to tables by reflection for the data-layer classes. ColumnProperties
        ''' picks the public, read-write, non-indexed properties of simple types. ToParameterValue
        ''' turns their values into parameters, and ToEntities copies result rows back by column
        ''' name. FindBy and FindFirst build SELECTs; Insert and Update first read the table's
        ''' columns and write only the properties found there. Table and column names are spliced
        ''' into the SQL text, values always go as parameters, and a given transaction is used
        ''' instead of the connection string.
        ''' </summary>
        Private Shared Function IsColumnType(t As Type) As Boolean
            ' Nullable(Of X) is judged by X, so Integer? counts as a column, while lists and other
            ' classes never do.
            t = If(Nullable.GetUnderlyingType(t), t)
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date) OrElse t Is GetType(Byte())
        End Function

        Private Shared Function ColumnProperties(t As Type) As IEnumerable(Of PropertyInfo)
            ' Indexed properties are left out because reading them needs index arguments, which
            ' GetValue here never passes.
            Return t.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters.Length = 0 AndAlso IsColumnType(p.PropertyType))
        End Function

        Private Shared Function ToParameterValue(value As Object) As Object
            ' Nothing is sent as SQL NULL.
            If value Is Nothing Then Return DBNull.Value
            ' Enums travel as their Integer value; for example,
            ' CLS_RelGroupUserInfo.eStatus.Active becomes 1.
            If TypeOf value Is [Enum] Then Return Convert.ToInt32(value)
            ' A Char with code 0 is written as an empty string; any other Char is written as a
            ' one-character string.
            If TypeOf value Is Char Then Return If(CChar(value) = ChrW(0), String.Empty, CStr(value))
            Return value
        End Function

        ''' <summary>Copies each column into the property of the same name; NULL leaves the default.</summary>
        Friend Shared Function ToEntities(Of T As New)(table As DataTable) As List(Of T)
            Dim list As New List(Of T)
            ' Only properties with a matching column are set, so a narrower Columns list leaves
            ' the others at their defaults.
            Dim props = ColumnProperties(GetType(T)).Where(Function(p) table.Columns.Contains(p.Name)).ToList
            For Each row As DataRow In table.Rows
                Dim item As New T
                For Each p In props
                    Dim value As Object = row(p.Name)
                    If value Is DBNull.Value Then Continue For
                    Dim target As Type = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
                    ' Enum properties are built from the number, so 1 gives
                    ' CLS_LicenseInfo.eStatus.Disabled. Other values go through CTypeDynamic to
                    ' the property type, or to X for Nullable(Of X).
                    p.SetValue(item, If(target.IsEnum, [Enum].ToObject(target, Convert.ToInt32(value)), CTypeDynamic(value, target)))
                Next
                list.Add(item)
            Next
            Return list
        End Function

        Friend Shared Function ToEntity(Of T As New)(Row As DataRow) As T
            ' Clone copies only the schema, so the new table holds exactly this row and index 0
            ' always exists.
            Dim table As DataTable = Row.Table.Clone
            table.ImportRow(Row)
            Return ToEntities(Of T)(table)(0)
        End Function

        Private Shared Function Run(Sql As String, ConnectionString As String, Transaction As CLS_SqlCommandWithTransaction, Parameters As List(Of SqlParameter)) As DataTable
            ' With a transaction, the connection string is ignored.
            If Transaction IsNot Nothing Then Return Transaction.ExecuteDatatable(Sql, Parameters.ToArray)
            Return SqlHelper.ExecuteDatatable(Sql, ConnectionString, Parameters.ToArray)
        End Function

        ''' <summary>
        ''' Query by example: filters on each property whose value differs from a New() instance.
        ''' </summary>
        Friend Shared Function FindBy(Of T As New)(TableName As String, Filter As T, ConnectionString As String, Optional Columns As String = "*", Optional Transaction As CLS_SqlCommandWithTransaction = Nothing) As List(Of T)
            Dim where As New List(Of String), parameters As New List(Of SqlParameter), blank As New T
            If Filter IsNot Nothing Then
                For Each p In ColumnProperties(GetType(T))
                    Dim value As Object = p.GetValue(Filter)
                    ' A value equal to the one on a new T counts as unset, so 0, False, Nothing or
                    ' the first enum member can never be filtered on.
                    If Object.Equals(value, p.GetValue(blank)) Then Continue For
                    where.Add(String.Format("[{0}] = @{0}", p.Name))
                    parameters.Add(New SqlParameter("@" & p.Name, ToParameterValue(value)))
                Next
            End If
            Dim sql As String = String.Format("SELECT {0} FROM {1}", Columns, TableName)
            ' Conditions are joined with AND; with no conditions, or a Nothing filter, every row
            ' of the table is returned.
            If where.Count > 0 Then sql &= " WHERE " & String.Join(" AND ", where)
            Return ToEntities(Of T)(Run(sql, ConnectionString, Transaction, parameters))
        End Function

        ''' <summary>
        ''' The first row (by Id) whose column holds the value; Nothing when none does (a Nothing
        ''' value finds none). Through the transaction when there is one.
        ''' </summary>
        Friend Shared Function FindFirst(Of T As New)(TableName As String, Column As String, Value As Object, ConnectionString As String, Optional Columns As String = "*", Optional Transaction As CLS_SqlCommandWithTransaction = Nothing) As T
            ' The table needs an Id column, because ties on the searched column resolve to the
            ' lowest Id.
            Dim sql As String = String.Format("SELECT {0} FROM {1} WHERE [{2}] = @Value ORDER BY Id", Columns, TableName, Column)
            Return ToEntities(Of T)(Run(sql, ConnectionString, Transaction, New List(Of SqlParameter) From {New SqlParameter("@Value", ToParameterValue(Value))})).FirstOrDefault
        End Function

        ''' <summary>Inserts the properties that are columns of the table, except the key; returns the new key.</summary>
        Friend Shared Function Insert(Of T)(TableName As String, Entity As T, KeyName As String, ConnectionString As String, Optional Transaction As CLS_SqlCommandWithTransaction = Nothing) As Integer
            ' WHERE 1 = 0 returns no rows, only the column list, which decides which properties
            ' are written.
            Dim columns = Run("SELECT * FROM " & TableName & " WHERE 1 = 0", ConnectionString, Transaction, New List(Of SqlParameter)).Columns
            Dim names As New List(Of String), parameters As New List(Of SqlParameter)
            For Each p In ColumnProperties(GetType(T))
                ' The key is skipped case-insensitively, leaving its value to the identity column.
                If String.Equals(p.Name, KeyName, StringComparison.OrdinalIgnoreCase) OrElse Not columns.Contains(p.Name) Then Continue For
                names.Add(p.Name)
                parameters.Add(New SqlParameter("@" & p.Name, ToParameterValue(p.GetValue(Entity))))
            Next
            ' For example, the properties Login and Name give INSERT INTO Users ([Login], [Name])
            ' VALUES (@Login, @Name); SELECT SCOPE_IDENTITY().
            Dim sql As String = String.Format("INSERT INTO {0} ([{1}]) VALUES (@{2}); SELECT SCOPE_IDENTITY()", TableName, String.Join("], [", names), String.Join(", @", names))
            ' SCOPE_IDENTITY() comes back as a decimal in the first cell, and CInt turns it into
            ' the new key.
            Dim id As Integer = CInt(Run(sql, ConnectionString, Transaction, parameters).Rows(0)(0))
            Dim key = GetType(T).GetProperty(KeyName)
            ' The new key is written back into the entity, which lets CLS_System.Save return
            ' SystemInfo.Id after an insert.
            If key IsNot Nothing AndAlso key.CanWrite Then key.SetValue(Entity, CTypeDynamic(id, key.PropertyType))
            Return id
        End Function

        ''' <summary>Updates the properties that are columns of the table on the row with the entity's key.</summary>
        Friend Shared Function Update(Of T)(TableName As String, Entity As T, KeyName As String, ConnectionString As String, Optional Transaction As CLS_SqlCommandWithTransaction = Nothing) As Integer
            Dim columns = Run("SELECT * FROM " & TableName & " WHERE 1 = 0", ConnectionString, Transaction, New List(Of SqlParameter)).Columns
            Dim sets As New List(Of String), parameters As New List(Of SqlParameter)
            For Each p In ColumnProperties(GetType(T))
                If Not columns.Contains(p.Name) Then Continue For
                ' The key gets a parameter but no SET entry, so it only selects the row in the
                ' WHERE clause.
                If Not String.Equals(p.Name, KeyName, StringComparison.OrdinalIgnoreCase) Then sets.Add(String.Format("[{0}] = @{0}", p.Name))
                parameters.Add(New SqlParameter("@" & p.Name, ToParameterValue(p.GetValue(Entity))))
            Next
            Dim sql As String = String.Format("UPDATE {0} SET {1} WHERE [{2}] = @{2}", TableName, String.Join(", ", sets), KeyName)
            If Transaction IsNot Nothing Then Return Transaction.ExecuteNonQuery(sql, parameters.ToArray)
            ' Returns the affected row count, so 0 means no row had that key.
            Return SqlHelper.ExecuteNonQuery(sql, ConnectionString, parameters.ToArray)
        End Function

        ''' <summary>The value column of the row with the highest key; DBNull when the table is empty.</summary>
        Friend Shared Function GetLastAssignedKey(TableName As String, KeyName As String, ColumnName As String, ConnectionString As String) As Object
            ' The outer SELECT wraps the subquery so an empty table still yields one NULL cell.
            ' For example, with keys 1, 2 and 5, it returns ColumnName from the row with key 5.
            Return SqlHelper.ExecuteScalar(String.Format("SELECT (SELECT [{2}] FROM {0} WHERE [{1}] = (SELECT MAX([{1}]) FROM {0}))", TableName, KeyName, ColumnName), ConnectionString)
        End Function

    End Class

End Namespace
