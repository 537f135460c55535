' Finds connection details for the corporate database, first in the shared corporate configuration
' and, failing that, through a SOAP web service. HasConnectionDbMinetra checks
' [GLOBAL].CONFIG_CORP, rereads it when the database name is blank and, if still blank, builds an
' instance with CorpCredentials and calls GetDbMinetraConnection, copying the four returned values
' into the configuration. Each instance holds the service address, a SOAP helper built from it and
' the header credentials.
#Region " Imports "

Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess.EntityObjects
Imports LORVAVEX.PROCNASA.Components
Imports System.IO

#End Region

Namespace Corp.BusinessLayer
''' <summary>
''' Classe que permite el acceso al WS de DBMinetra
''' </summary>
Public Class CLS_MinetraCorpWebService_BAL

#Region "Attributes"

    Private WSURL As String = aox(1960344358)
    ''' <summary>
    ''' VB runs field initializers in declaration order, so _soap gets the WSURL value set on the
    ''' line above; swapping them would pass Nothing.
    ''' </summary>
    Private _soap As CLS_WebService.SOAP = New CLS_WebService.SOAP(WSURL)

    Private _UserName As String = CLS_AES.Encrypt(aox(1960331281))
    Private _Password As String = CLS_AES.Encrypt(aox(1960331311))

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Both values replace the field defaults as given and are later sent unchanged as SOAP header
    ''' parameters.
    ''' </summary>
    Public Sub New(ByVal UserName As String, ByVal Password As String)
        _UserName = UserName
        _Password = Password
    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' A nonblank database name returns True with no I/O; otherwise [GLOBAL].CONFIG_CORP is
    ''' replaced by a freshly read one even if the service lookup then fails.
    ''' </summary>
    Public Shared Function HasConnectionDbMinetra() As Boolean
        If [GLOBAL].CONFIG_CORP Is Nothing OrElse [GLOBAL].CONFIG_CORP.DbMinetraDataBase.Trim() = String.Empty Then
            [GLOBAL].CONFIG_CORP = New CLS_ConfigCorp(aox(1960344413))
            [GLOBAL].CONFIG_CORP.Read()
            If [GLOBAL].CONFIG_CORP IsNot Nothing AndAlso [GLOBAL].CONFIG_CORP.DbMinetraDataBase.Trim() <> String.Empty Then
                Return True
            Else
                Dim c As New CorpCredentials
                Dim WsMinetra As New CLS_MinetraCorpWebService_BAL(c.GetUserName(), c.GetPassword())
                ' Exceptions from the service call propagate to the caller; a Nothing result gives
                ' False.
                Dim ConnInfo As CLS_SQLConnectionInfo = WsMinetra.GetDbMinetraConnection()
                If ConnInfo IsNot Nothing Then
                    [GLOBAL].CONFIG_CORP.DbMinetraServer = ConnInfo.Server
                    [GLOBAL].CONFIG_CORP.DbMinetraUser = ConnInfo.UserName
                    [GLOBAL].CONFIG_CORP.DbMinetraPassword = ConnInfo.Password
                    [GLOBAL].CONFIG_CORP.DbMinetraDataBase = ConnInfo.Database
                    ' After this copy the global configuration has a database name, so later calls
                    ' in this process take the first True branch.
                    [GLOBAL].CONFIG_CORP.LoadXMLSchema()
                    [GLOBAL].CONFIG_CORP.Save()
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Obtiene los datos de conexión de la base de datos del corporativo
    ''' </summary>
    Public Function GetDbMinetraConnection() As CLS_SQLConnectionInfo
        Try
            ' The serial comes from [GLOBAL].CONFIG, not CONFIG_CORP, and is the only body
            ' parameter.
            Dim Series As String = [GLOBAL].CONFIG.LicenseSerial
            ' Ejecuta el WebService
            Dim wsRequestInfo As New CLS_WebService.SOAP.WsRequestInfo
            With wsRequestInfo
                .SoapAction = aox(1960344427)
                .MethodName = aox(1960344219)
                .Params = New Dictionary(Of String, String)
                .Params.Add(aox(1960344254), Series)
                .HeaderName = aox(1960344256)
                .HeaderParams = New Dictionary(Of String, String)
                .HeaderParams.Add(aox(1960344287), _UserName)
                .HeaderParams.Add(aox(1960344731), _Password)
            End With
            ' A missing or blank response returns Nothing before the error check, so a failed call
            ' without a body reads as no connection, not as an error.
            Dim wsResponse As CLS_WebService.SOAP.WsResponseInfo = _soap.Invoke(wsRequestInfo)

            ' Obtener resultado del WebService
            If wsResponse Is Nothing OrElse String.IsNullOrWhiteSpace(wsResponse.ResponseString) Then Return Nothing

            'Verificar que el WebService se haya terminado de ejecutar
            If wsResponse.ResponseExceptionInfo IsNot Nothing Then
                Throw New Exception(String.Format(aox(1960344288), wsResponse.ResponseExceptionInfo.Status, wsResponse.ResponseExceptionInfo.Message))
            End If

            'Transformar el resultado del WebService
            Using ds As New DataSet()
                Using sr As New StringReader(wsResponse.ResponseString)
                    ds.ReadXml(sr)
                End Using
                If ds IsNot Nothing AndAlso _
                     ds.Tables.Contains(aox(1960344305)) AndAlso _
                     ds.Tables(aox(1960344305)).Rows.Count > 0 Then
                    ' Only the first row of the named table is read; DBNull columns become empty
                    ' strings through ToString.
                    Return New CLS_SQLConnectionInfo With
                    {
                        .Server = ds.Tables(aox(1960344305)).Rows(0)(aox(1960315701)).ToString(),
                        .UserName = ds.Tables(aox(1960344305)).Rows(0)(aox(1960344094)).ToString(),
                        .Password = ds.Tables(aox(1960344305)).Rows(0)(aox(1960344731)).ToString(),
                        .Database = ds.Tables(aox(1960344305)).Rows(0)(aox(1960344111)).ToString()
                    }
                Else

                    Return Nothing
                End If
            End Using
        Catch ex As Exception
            ' Errors, including the status error thrown above, are rethrown with the caught
            ' message formatted into new text.
            Throw New Exception(String.Format(aox(1960344112), ex.Message))
        End Try
    End Function

#End Region
End Class
End Namespace
