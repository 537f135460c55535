Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer.InternalBooks

    ''' <summary>The linked fields of the policy configurations (table PolicyFieldConfig).</summary>
    Public Class CLS_PolicyFieldConfigDAL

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

        Public Function GetFieldsConfiguration(ByVal ConfigurationId As String) As List(Of CLS_PolicyFieldConfigInfo)
            ' Fields come back in Id order, each mapped to an entity; a configuration without
            ' fields gives an empty list.
            Return SQLFunctions.ToEntities(Of CLS_PolicyFieldConfigInfo)(SqlHelper.ExecuteDatatable("SELECT * FROM PolicyFieldConfig WHERE ConfigurationId = @ConfigurationId ORDER BY Id", ConnectionString, New SqlParameter("@ConfigurationId", ConfigurationId)))
        End Function

        Public Function ClearFields(ByVal ConfigurationId As Integer) As Integer
            ' Returns the rows removed. Calling this and then Insert for each field replaces a
            ' configuration's whole field list.
            Return SqlHelper.ExecuteNonQuery("DELETE FROM PolicyFieldConfig WHERE ConfigurationId = @ConfigurationId", ConnectionString, New SqlParameter("@ConfigurationId", ConfigurationId))
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(ByVal Info As CLS_PolicyFieldConfigInfo) As Integer
            ' The table name is written here directly, with Id as the key column.
            Return SQLFunctions.Insert("PolicyFieldConfig", Info, "Id", ConnectionString)
        End Function

    End Class

End Namespace
