Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>
    ''' Integrator configurations: the rows of the eIntegratorConfig book's table, and their
    ''' process buttons (table Buttons).
    ''' </summary>
    Public Class CLS_IntegratorConfig_DAL

        ''' <summary>
        ''' Only Insert and Update use this constant; the other queries write eIntegratorConfig into
        ''' their SQL text, so a rename must touch both.
        ''' </summary>
        Private Const TableName As String = "eIntegratorConfig"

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

        ''' <summary>Nothing when there is no such configuration.</summary>
        Public Function GetIntegratorConfig(ByVal Id As Integer) As CLS_IntegratorConfig_Info
            ' FirstOrDefault turns an empty result into Nothing instead of raising an error.
            Return SQLFunctions.ToEntities(Of CLS_IntegratorConfig_Info)(SqlHelper.ExecuteDatatable("SELECT * FROM eIntegratorConfig WHERE ID = @Id", ConnectionString, New SqlParameter("@Id", Id))).FirstOrDefault
        End Function

        ''' <summary>Nothing when no configuration has that key.</summary>
        Public Function GetIntegratorConfig(ByVal ConfigurationKey As String) As CLS_IntegratorConfig_Info
            ' ORDER BY ID makes the row with the lowest Id the one returned when several rows
            ' share a key.
            Return SQLFunctions.ToEntities(Of CLS_IntegratorConfig_Info)(SqlHelper.ExecuteDatatable("SELECT * FROM eIntegratorConfig WHERE ConfigurationKey = @Key ORDER BY ID", ConnectionString, New SqlParameter("@Key", ConfigurationKey))).FirstOrDefault
        End Function

        ''' <summary>0 when no configuration has that key.</summary>
        Public Function GetId(ByVal ConfigurationKey As String) As Integer
            Dim config As CLS_IntegratorConfig_Info = GetIntegratorConfig(ConfigurationKey)
            ' 0 is the not-found value, so a caller tests for 0 rather than for Nothing.
            Return If(config Is Nothing, 0, config.Id)
        End Function

        Public Function GetSimpleReport() As DataTable
            ' A fixed column list ordered by key, returned as a raw table rather than as entities.
            Return SqlHelper.ExecuteDatatable("SELECT ID, ConfigurationKey, IntegratorSchemeName, IntegratorViewName, MESTATUS, ALMESTATUS, DLTESTATUS, IDXMAXCONNECTERR, LOG_PATH, " &
                                              "IDXSRVCONNERR, IDXTIMEOUTCONNERR, CLIENTES_ACTIVAR, CLIENTES_DESACTIVAR FROM eIntegratorConfig ORDER BY ConfigurationKey", ConnectionString)
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal Info As CLS_IntegratorConfig_Info) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the rows updated.</summary>
        Public Function Update(ByVal Info As CLS_IntegratorConfig_Info) As Integer
            Return SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
        End Function

        ''' <summary>Returns the rows deleted.</summary>
        Public Function Delete(ByVal ConfigurationKey As String) As Integer
            Return SqlHelper.ExecuteNonQuery("DELETE FROM eIntegratorConfig WHERE ConfigurationKey = @Key", ConnectionString, New SqlParameter("@Key", ConfigurationKey))
        End Function

        ''' <summary>
        ''' Replaces the process buttons of the configuration with its ProcessButtons, bound to it
        ''' (program eIntegratorConfig, IdConfiguracion = its Id); returns how many were bound.
        ''' </summary>
        Public Function SaveBindingProcessButtons(ByVal Info As CLS_IntegratorConfig_Info) As Integer
            ' The enum member's name as text is the ProgramName that every button row of this
            ' class is stored and deleted under.
            Dim program As String = CLS_ButtonInfo.eProgramName.eIntegratorConfig.ToString
            ' Info.Id must already hold the stored configuration's Id, because both this delete
            ' and each new row use it. Clearing first makes the stored set match ProcessButtons,
            ' so a button dropped from the list is removed; an empty list deletes them all and
            ' returns 0.
            SqlHelper.ExecuteNonQuery("DELETE FROM Buttons WHERE ProgramName = @ProgramName AND IdConfiguracion = @Id", ConnectionString, New SqlParameter("@ProgramName", program), New SqlParameter("@Id", Info.Id))
            For Each button As CLS_ButtonInfo In Info.ProcessButtons
                ' The caller's button objects are changed in place, so they are bound to this
                ' configuration whatever values they held before.
                button.ProgramName = program
                button.IdConfiguracion = Info.Id
                ' Each button becomes a new row keyed on Id; the value returned by Insert is not
                ' kept.
                SQLFunctions.Insert("Buttons", button, "Id", ConnectionString)
            Next
            ' The count is taken from the list, so three buttons give 3 whatever the inserts
            ' reported.
            Return Info.ProcessButtons.Count
        End Function

    End Class

End Namespace
