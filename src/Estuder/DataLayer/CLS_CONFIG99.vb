Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Estuder.DataLayer

    ''' <summary>
    ''' The client configuration record (table CONFIG99), locally or in the corporate database.
    ''' </summary>
    Public Class CLS_CONFIG99

        ''' <summary>
        ''' SQLFunctions uses this name for its generic queries; the hand-written SQL below names
        ''' CONFIG99 directly.
        ''' </summary>
        Private Const TableName As String = "CONFIG99"

        Private mConnectionString As String

        Public Property ConnectionString As String
            Get
                Return If(mConnectionString, PROCNASA.GLOBAL.CONFIG.EstuderConnectionString)
            End Get
            Set(value As String)
                mConnectionString = value
            End Set
        End Property

        ''' <summary>The record in the corporate database that GLOBAL.CONFIG_CORP names.</summary>
        Public Function GetConfigDbMinetra() As CLS_EstuderConfigurationInfo
            Dim corp = PROCNASA.GLOBAL.CONFIG_CORP
            Dim corpConnection As String = String.Format("Data Source={0};Initial Catalog={1};User ID={2};Password={3}", corp.DbMinetraServer, corp.DbMinetraDataBase, corp.DbMinetraUser, corp.DbMinetraPassword)
            ' An unfilled CLS_EstuderConfigurationInfo serves as the filter, and the first match
            ' is returned, or Nothing when there is none.
            Return SQLFunctions.FindBy(TableName, New CLS_EstuderConfigurationInfo, corpConnection).FirstOrDefault
        End Function

        Public Function GetConfig() As CLS_EstuderConfigurationInfo
            ' Same as GetConfig(UserName) with a blank name.
            Return GetConfig(String.Empty)
        End Function

        ''' <summary>The record of the user; a blank name gives the first record.</summary>
        Public Function GetConfig(UserName As String) As CLS_EstuderConfigurationInfo
            ' FirstOrDefault gives Nothing when no record matches.
            Return SQLFunctions.FindBy(TableName, New CLS_EstuderConfigurationInfo With {.UserName = UserName}, ConnectionString).FirstOrDefault
        End Function

        Public Function Insert(Info As CLS_EstuderConfigurationInfo) As Integer
            Return SQLFunctions.Insert(TableName, Info, "Id", ConnectionString)
        End Function

        Public Function Update(Info As CLS_EstuderConfigurationInfo) As Integer
            ' Returns Info.Id as passed in, not a value read back from the database.
            SQLFunctions.Update(TableName, Info, "Id", ConnectionString)
            Return Info.Id
        End Function

        Public Function GetImageData() As Byte()
            Dim info = GetConfig()
            ' Reads the whole record through GetConfig(); gives Nothing when no record exists.
            Return If(info Is Nothing, Nothing, info.Image)
        End Function

        Public Function GetLogoFileData() As Byte()
            Dim info = GetConfig()
            Return If(info Is Nothing, Nothing, info.LogoFileData)
        End Function

        Public Function UpdateTrainingProject(LastProductionProjectId As Integer) As Boolean
            ' Has no WHERE, so every CONFIG99 row gets the project; True when at least one row
            ' changed.
            Return SqlHelper.ExecuteNonQuery("UPDATE CONFIG99 SET TrainingProjectId = @ProjectId", ConnectionString, New SqlParameter("@ProjectId", LastProductionProjectId)) > 0
        End Function

        ''' <summary>The last option-type id handed out.</summary>
        Public Function GetOptionType() As Integer
            Dim value As Object = SqlHelper.ExecuteScalar("SELECT MAX(OptionTypeId) FROM CONFIG99", ConnectionString)
            ' MAX is NULL when there are no rows or every value is NULL, and that case becomes 0.
            Return If(value Is Nothing OrElse value Is DBNull.Value, 0, CInt(value))
        End Function

        ''' <summary>Hands out the next option-type id.</summary>
        Public Function UpdateOptionTypeId() As Integer
            ' Increments every row, counting NULL as 0, then reads back the largest value; a value
            ' of 7 becomes 8 and 8 is returned. With no rows nothing changes and 0 is returned.
            SqlHelper.ExecuteNonQuery("UPDATE CONFIG99 SET OptionTypeId = ISNULL(OptionTypeId, 0) + 1", ConnectionString)
            Return GetOptionType()
        End Function

    End Class

End Namespace
