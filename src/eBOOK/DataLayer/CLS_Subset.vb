Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBook.DataLayer

    ''' <summary>Sub-sets (table SUBSET) and their process lists (table SUBSET_PROCESS).</summary>
    Public Class CLS_Subset

        Private Const TableName As String = "SUBSET"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The sub-set with its process list; Nothing when there is none.</summary>
        Public Function GetSubSetConfiguration(ByVal Id As Integer) As CLS_SubsetInfo
            Return Find(New CLS_SubsetInfo With {.Id = Id})
        End Function

        ''' <summary>The sub-set with this code and its process list; Nothing when there is none.</summary>
        Public Function GetSubSetConfiguration(ByVal Code As String) As CLS_SubsetInfo
            Return Find(New CLS_SubsetInfo With {.Code = Code})
        End Function

        Private Function Find(ByVal Filter As CLS_SubsetInfo) As CLS_SubsetInfo
            Dim found As CLS_SubsetInfo = FindBy(Filter).FirstOrDefault
            If found IsNot Nothing Then found.Processes = GetSubsetProcessList(found.Id)
            Return found
        End Function

        Public Function GetSubsetProcessList(ByVal SubsetId As Integer) As List(Of CLS_SubsetProcessInfo)
            Return SQLFunctions.ToEntities(Of CLS_SubsetProcessInfo)(SqlHelper.ExecuteDatatable("SELECT * FROM SUBSET_PROCESS WHERE SubsetId = @SubsetId ORDER BY Id", ConnectionString, New SqlParameter("@SubsetId", SubsetId)))
        End Function

        ''' <summary>Clears the sub-set's process list.</summary>
        Public Function DeleteProcess(ByVal SubsetId As Integer) As Integer
            Return SqlHelper.ExecuteNonQuery("DELETE FROM SUBSET_PROCESS WHERE SubsetId = @SubsetId", ConnectionString, New SqlParameter("@SubsetId", SubsetId))
        End Function

        ''' <summary>Adds the sub-set and its process list; returns the new Id.</summary>
        Public Function Insert(ByVal SubSet As CLS_SubsetInfo) As Integer
            SQLFunctions.Insert(TableName, SubSet, "Id", ConnectionString)
            SaveProcesses(SubSet)
            Return SubSet.Id
        End Function

        ''' <summary>Rewrites the sub-set, and its process list when it carries one.</summary>
        Public Function Update(ByVal SubSet As CLS_SubsetInfo) As Integer
            Update = SQLFunctions.Update(TableName, SubSet, "Id", ConnectionString)
            SaveProcesses(SubSet)
        End Function

        Private Sub SaveProcesses(ByVal SubSet As CLS_SubsetInfo)
            If SubSet.Processes Is Nothing Then Return
            DeleteProcess(SubSet.Id)
            For Each process As CLS_SubsetProcessInfo In SubSet.Processes
                process.SubsetId = SubSet.Id
                SQLFunctions.Insert("SUBSET_PROCESS", process, "Id", ConnectionString)
            Next
        End Sub

        ''' <summary>Removes the sub-set and its process list; returns the rows removed from SUBSET.</summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            DeleteProcess(Id)
            Return SqlHelper.ExecuteNonQuery("DELETE FROM SUBSET WHERE Id = @Id", ConnectionString, New SqlParameter("@Id", Id))
        End Function

        ''' <summary>Query by example: filters on the properties that differ from a new instance.</summary>
        Public Function FindBy(ByVal Filter As CLS_SubsetInfo) As List(Of CLS_SubsetInfo)
            Return SQLFunctions.FindBy(TableName, Filter, ConnectionString)
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Id, Code, Title, SourceType, SourceId FROM SUBSET ORDER BY Code", ConnectionString)
        End Function

        ''' <summary>The sub-sets by code, as the library copier matches them.</summary>
        Public Function GetSimpleHelpTableActualizarProyectobyBiblioteca() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Id, Code FROM SUBSET ORDER BY Code", ConnectionString)
        End Function

    End Class

End Namespace
