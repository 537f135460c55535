Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Project variables: the rows of the ProjectVariables book's fixed header table. NumeroValue
    ''' is the book's CurrencyValue column.
    ''' </summary>
    Public Class CLS_ProjectVariableDAL

        ''' <summary>
        ''' The aliases give the result columns the entity's property names, so ID reads as Id and
        ''' CurrencyValue reads as NumeroValue.
        ''' </summary>
        Private Const Columns As String = "ID AS Id, ProgramName, SectionName, VariableType, VariableName, CurrencyValue AS NumeroValue"

        ''' <summary>
        ''' Stays Nothing until set, which means the system connection is used.
        ''' </summary>
        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                ' Only a Nothing value falls back to the system connection string.
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        Private Function Find(ByVal Where As String, ByVal ParamArray Parameters() As SqlParameter) As List(Of CLS_ProjectVariableInfo)
            ' Where is pasted into the SQL text and must be empty or a whole WHERE clause, with
            ' its values passed as parameters. For example, "WHERE ID = @Id" gives "SELECT … FROM
            ' ProjectVariables WHERE ID = @Id ORDER BY ID".
            Return SQLFunctions.ToEntities(Of CLS_ProjectVariableInfo)(SqlHelper.ExecuteDatatable(String.Format("SELECT {0} FROM ProjectVariables {1} ORDER BY ID", Columns, Where), ConnectionString, Parameters))
        End Function

        ''' <summary>Nothing when there is no such variable.</summary>
        Public Function GetProjectVariable(ByVal Id As Short) As CLS_ProjectVariableInfo
            ' Takes a Short, although Insert returns an Integer and DeleteProjectVariable takes
            ' one.
            Return Find("WHERE ID = @Id", New SqlParameter("@Id", Id)).FirstOrDefault
        End Function

        ''' <summary>Nothing when the program's section has no variable of that name.</summary>
        Public Function GetProjectVariable(ByVal ProgramName As String, ByVal SectionName As String, ByVal VariableName As String) As CLS_ProjectVariableInfo
            ' All three names must match; FirstOrDefault gives Nothing when none do.
            Return Find("WHERE ProgramName = @ProgramName AND SectionName = @SectionName AND VariableName = @VariableName",
                New SqlParameter("@ProgramName", ProgramName), New SqlParameter("@SectionName", SectionName), New SqlParameter("@VariableName", VariableName)).FirstOrDefault
        End Function

        Public Function GetAllProjectVariables() As List(Of CLS_ProjectVariableInfo)
            ' An empty clause leaves no filter, so every variable comes back in ID order.
            Return Find(String.Empty)
        End Function

        Private Shared Function Values(ByVal Info As CLS_ProjectVariableInfo) As SqlParameter()
            ' Insert and Update share this parameter set. Insert's statement does not use @Id;
            ' Update matches its row on it. @NumeroValue is written to the CurrencyValue column.
            Return {New SqlParameter("@ProgramName", Info.ProgramName), New SqlParameter("@SectionName", Info.SectionName), New SqlParameter("@VariableType", Info.VariableType),
                New SqlParameter("@VariableName", Info.VariableName), New SqlParameter("@NumeroValue", Info.NumeroValue), New SqlParameter("@Id", Info.Id)}
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal Info As CLS_ProjectVariableInfo) As Integer
            ' The insert and SCOPE_IDENTITY run in one batch, so the identity read is the one this
            ' insert created. CInt converts it, and the new Id is written back onto the caller's
            ' object.
            Info.Id = CInt(SqlHelper.ExecuteScalar("INSERT INTO ProjectVariables (ProgramName, SectionName, VariableType, VariableName, CurrencyValue) VALUES (@ProgramName, @SectionName, @VariableType, @VariableName, @NumeroValue); SELECT SCOPE_IDENTITY()", ConnectionString, Values(Info)))
            Return Info.Id
        End Function

        ''' <summary>Returns the rows changed.</summary>
        Public Function Update(ByVal Info As CLS_ProjectVariableInfo) As Integer
            ' The row is found by ID; 0 means no row had Info.Id.
            Return SqlHelper.ExecuteNonQuery("UPDATE ProjectVariables SET ProgramName = @ProgramName, SectionName = @SectionName, VariableType = @VariableType, VariableName = @VariableName, CurrencyValue = @NumeroValue WHERE ID = @Id", ConnectionString, Values(Info))
        End Function

        ''' <summary>Returns the rows removed.</summary>
        Public Function DeleteProjectVariable(ByVal Id As Integer) As Integer
            ' Returns 0 when no row has that ID.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM ProjectVariables WHERE ID = @Id", ConnectionString, New SqlParameter("@Id", Id))
        End Function

    End Class

End Namespace
