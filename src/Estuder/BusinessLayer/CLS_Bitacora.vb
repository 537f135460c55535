' Records log entries, copies them to a statistics store, and sends pending log rows to a remote
' statistical service. The PushBitacora overloads all lead to the five-argument User version,
' which writes through the data layer first and then through the statistics layer; the obsolete
' overloads write only through the data layer. The query and maintenance methods pass straight
' through to the data layer. SendStatistics runs only between VerifySendingStatistics and
' ResetSendingStatistics. It takes one batch from GetTopBitacora, serializes it with
' getStatsString, sends it with retries, and marks acknowledged rows through procSentStatistics.
Imports LORVAVEX.MINETRA.CoreFoundation.Corp.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Estuder.BusinessLayer
Public Class CLS_Bitacora
    ''' <summary>
    ''' Data-layer instance owned by this object; the ConnectionString property reads and writes
    ''' only this instance.
    ''' </summary>
    Private bitacoraDataLayer As New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_Bitacora
    ''' <summary>
    ''' Second destination for each entry written by the five-argument User overload.
    ''' ConnectionString does not set its connection.
    ''' </summary>
    Private statisticsLayer As New CLS_BitacoraEstadisticas_BAL

    Public Property ConnectionString() As String
        Get
            Return bitacoraDataLayer.ConnectionString
        End Get
        Set(ByVal Value As String)
            bitacoraDataLayer.ConnectionString = Value
        End Set
    End Property


    ''' <summary>
    ''' Inserta un registro en la tabla de emtrenamiento
    ''' </summary>
    ''' <param name="UserId">Identificador de usuario que realiza la operación</param>
    ''' <param name="LogType">Tipo de bitácora</param>
    ''' <param name="LogMessage">Descripción del mensaje de la bitácora</param>
    ''' <param name="StationName">Nombre del equipo(estación de trabajo)</param>
    ''' <returns>Identificador del registro insertado</returns>
    <Obsolete("Función obsoleta")> _
    Public Function PushBitacora(ByVal UserId As Integer, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String, ByVal StationName As String) As Integer
        ' When ValidarPublicacion returns True, nothing is written and 0 is returned. Every
        ' writing overload checks this, either here or in the overload it delegates to.
        If ValidarPublicacion() Then
            Return 0
        End If

        Return bitacoraDataLayer.PushBitacora(UserId, LogType, LogMessage, StationName)
    End Function

    ''' <summary>
    ''' Inserta un registro en la tabla de emtrenamiento
    ''' </summary>
    ''' <param name="UserId">Identificador de usuario que realiza la operación</param>
    ''' <param name="LogType">Tipo de bitácora</param>
    ''' <param name="LogMessage">Descripción del mensaje de la bitácora</param>
    ''' <returns>Identificador del registro insertado</returns>
    <Obsolete("Función obsoleta")> _
    Public Function PushBitacora(ByVal UserId As Integer, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String) As Integer
        If ValidarPublicacion() Then
            Return 0
        End If

        ' Same as the four-argument overload but uses the local machine name as the station.
        ' Neither obsolete overload reaches the statistics layer.
        Return bitacoraDataLayer.PushBitacora(UserId, LogType, LogMessage, System.Windows.Forms.SystemInformation.ComputerName)
    End Function

    ''' <summary>
    ''' Inserta un registro en la tabla de emtrenamiento
    ''' </summary>
    ''' <param name="User">Usuario que realiza la operación</param>
    ''' <param name="LogType">Tipo de bitácora</param>
    ''' <param name="LogMessage">Descripción del mensaje de la bitácora</param>
    ''' <returns>Identificador del registro insertado</returns>
    Public Function PushBitacora(ByVal User As PROCNASA.Classes.CLS_USUARIO, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String, ByVal formName As String, ByVal element As CLS_OptionTypeInfo.eMinetraElement) As Integer
        If ValidarPublicacion() Then
            Return 0
        End If
        ' The data-layer insert runs first and supplies the identifier the caller gets. It adds
        ' the machine name and SateliteProductName to the caller's values.
        Dim result As Integer = bitacoraDataLayer.PushBitacora(User, LogType, LogMessage, System.Windows.Forms.SystemInformation.ComputerName, PROCNASA.GLOBAL.SateliteProductName, formName, element, "")
        ' ProjectCode is sent only when IsNumeric accepts it, otherwise 0. If this call throws,
        ' the row from the line above is already written and its identifier never reaches the
        ' caller.
        statisticsLayer.PushBitacora(User, LogType, LogMessage, formName, element, If(IsNumeric(PROCNASA.GLOBAL.CONFIG.ProjectCode), PROCNASA.GLOBAL.CONFIG.ProjectCode, 0))
        Return result
    End Function

    Public Function PushBitacora(ByVal User As PROCNASA.Classes.CLS_USUARIO, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String, ByVal element As CLS_OptionTypeInfo.eMinetraElement) As Integer
        ' Form name defaults to String.Empty; all writing still happens in the five-argument
        ' version.
        Return PushBitacora(User, LogType, LogMessage, String.Empty, element)
    End Function
    ''' <summary>
    ''' Inserta un registro en la tabla de emtrenamiento
    ''' </summary>
    ''' <param name="User">Usuario que realiza la operación</param>
    ''' <param name="LogType">Tipo de bitácora</param>
    ''' <param name="LogMessage">Descripción del mensaje de la bitácora</param>
    ''' <returns>Identificador del registro insertado</returns>
    Public Function PushBitacora(ByVal User As PROCNASA.Classes.CLS_USUARIO, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String, ByVal formName As String) As Integer
        ' Element defaults to eMinetraElement.None.
        Return PushBitacora(User, LogType, LogMessage, formName, CLS_OptionTypeInfo.eMinetraElement.None)
    End Function

    ''' <summary>
    ''' Inserta un registro en la tabla de emtrenamiento
    ''' </summary>
    ''' <param name="User">Usuario que realiza la operación</param>
    ''' <param name="LogType">Tipo de bitácora</param>
    ''' <param name="LogMessage">Descripción del mensaje de la bitácora</param>
    ''' <returns>Identificador del registro insertado</returns>
    Public Function PushBitacora(ByVal User As PROCNASA.Classes.CLS_USUARIO, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String) As Integer
        ' Both optional details take their defaults: empty form name and element None.
        Return PushBitacora(User, LogType, LogMessage, String.Empty, CLS_OptionTypeInfo.eMinetraElement.None)
    End Function

    Public Function GetSimpleReport(ByVal InitialDate As Date, ByVal FinalDate As Date) As DataTable
        Return bitacoraDataLayer.GetSimpleReport(InitialDate, FinalDate)
    End Function

    Public Function GetSimpleReport(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal UserId As String) As DataTable
        Return bitacoraDataLayer.GetSimpleReport(InitialDate, FinalDate, UserId)
    End Function

    Public Function ExisteEnBitacora(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal TipoBitacora As CLS_BitacoraInfo.eType) As Boolean
        Return bitacoraDataLayer.ExisteEnBitacora(InitialDate, FinalDate, TipoBitacora)
    End Function
    Public Function GetBitacora(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal TipoBitacora As CLS_BitacoraInfo.eType, ByVal Mensaje As String) As List(Of CLS_BitacoraInfo)
        Return bitacoraDataLayer.GetBitacora(InitialDate, FinalDate, TipoBitacora, Mensaje)
    End Function

    Public Function SpaceUsed(ByVal Dias As Integer) As Single
        Return bitacoraDataLayer.SpaceUsed(Dias)
    End Function

    Public Function CleanBitacora(ByVal Dias As Integer) As Boolean
        Return bitacoraDataLayer.CleanBitacora(Dias)
    End Function

    '''' <summary>
    '''' Tiene el permiso para la publicación del servicio
    '''' </summary>
    '''' <remarks>Verifica por archivo de configuración el permiso</remarks>
    Private Function ValidarPublicacion()
        Return IO.File.Exists("")
    End Function

    ''' <summary>
    ''' Unlike the other queries, this uses the connection string passed in rather than the
    ''' ConnectionString property.
    ''' </summary>
    Public Function GetSCCBitacora(ByVal ConnectionString As String) As DataTable
        Return bitacoraDataLayer.GetSCCBitacora(ConnectionString)
    End Function

    Public Function GetBitacora(ByVal Row As DataRow) As CLS_BitacoraInfo
        Return bitacoraDataLayer.GetBitacora(Row)
    End Function


    Public Function UpdateSCCBitacora(ByVal Id As Integer, ByVal ConnectionString As String) As Boolean
        Return bitacoraDataLayer.UpdateSCCBitacora(Id, ConnectionString)
    End Function


    Public Sub SendStatisticsAsync()
        ' Fire-and-forget: the Task is not returned, so callers cannot wait for or observe the
        ' send, which can sleep for minutes during retries.
        Task.Run(Sub()
                     Me.SendStatistics()
                 End Sub)
    End Sub

    ''' <summary>
    ''' Envia las estadisticas al MINETRA Data Center
    ''' </summary>
    Public Sub SendStatistics()
        ' Becomes True only after VerifySendingStatistics succeeds, so the outer Finally calls
        ' ResetSendingStatistics only for a call that passed that gate. An early exit at the gate
        ' does not reset it.
        Dim enableSending As Boolean = False
        Try
            If Not bitacoraDataLayer.VerifySendingStatistics() Then
                Exit Sub
            End If
            enableSending = True

            Dim configClient As New CLS_ClientConfiguration

            ' The client configuration's SendStatistics flag can still cancel the send after the
            ' gate has passed; the Finally resets the gate in that case too.
            If Not configClient.GetConfig().SendStatistics Then
                Exit Sub
            End If

            Dim configService As New PROCNASA.BusinessLayer.CLS_SupportServiceModel("Support")
            ' Allows ten minutes for the upload, one minute each to open and close, and replies of
            ' up to 5242880 bytes (5 x 1024 x 1024).
            configService.WSHttpBinding_.SendTimeout = TimeSpan.Parse("00:10:00")
            configService.WSHttpBinding_.CloseTimeout = TimeSpan.Parse("00:01:00")
            configService.WSHttpBinding_.OpenTimeout = TimeSpan.Parse("00:01:00")
            configService.WSHttpBinding_.MaxReceivedMessageSize = 5242880 '5 Mb

            Dim user As New PROCNASA.BusinessLayer.CLS_BusinessServices_C()
            Dim service As New CoreFoundation.StatisticalService.ServiceClient(configService.WSHttpBinding_, configService.EndpointAddress_)
            ' Service credentials are taken from the Pm1 and Pm2 values of a new
            ' CLS_BusinessServices_C.
            service.ClientCredentials.UserName.UserName = user.Pm1
            service.ClientCredentials.UserName.Password = user.Pm2

            ' The outer loop retries only failures in fetching or serializing the batch. It makes
            ' three attempts, pausing one minute after each of the first two failures and not
            ' after the third.
            Dim intentosBitacora As Integer = 3
            Dim intentosSaveStatistics As Integer
            Dim ds As DataTable
            Dim s As String
            Try
                While intentosBitacora > 0
                    Try
                        ds = bitacoraDataLayer.GetTopBitacora()
                        ' With no pending rows the send ends without calling the service.
                        If ds Is Nothing OrElse ds.Rows.Count = 0 Then
                            Exit While
                        End If

                        s = Me.getStatsString(ds)

                        ' The inner counter resets for each batch: three SaveStatistics tries,
                        ' pausing 30 seconds after the first and second failures. A batch that
                        ' never goes through costs about 60 seconds of sleep before the whole
                        ' method exits.
                        intentosSaveStatistics = 3
                        While intentosSaveStatistics > 0
                            Try
                                Dim resultIds() As Integer = service.SaveStatistics(s)

                                ' This call sits inside the inner Try, so a failure while marking
                                ' rows counts as a failed save, and the same string is sent again
                                ' on the next try.
                                Me.procSentStatistics(ds, resultIds)
                                Exit While
                            Catch ex As Exception
                                intentosSaveStatistics -= 1
                                ' A forcibly closed connection, matched by the upper-cased inner
                                ' message, ends the whole method at once with no more retries. The
                                ' Finally blocks still close the client and reset the gate.
                                If ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message.ToUpper.Trim = "LA CONEXIÓN EXISTENTE SE CERRÓ DE FORMA FORZADA POR EL HOST REMOTO" Then
                                    Exit Sub
                                End If

                                If intentosSaveStatistics > 0 Then
                                    Threading.Thread.Sleep(30000) '30 segundo
                                Else
                                    Exit Sub
                                End If
                            End Try
                        End While

                        ' Only one batch is sent per call; rows beyond what GetTopBitacora
                        ' returned wait for a later SendStatistics.
                        Exit While
                    Catch ex As Exception
                        intentosBitacora -= 1
                        If intentosBitacora > 0 Then
                            Threading.Thread.Sleep(60000) '1 minuto
                        End If
                    End Try
                End While
            Finally
                ' Close is called only in the Opened state, so a client that is faulted or was
                ' never opened is left as it is.
                If service.State = ServiceModel.CommunicationState.Opened Then
                    service.Close()
                End If
            End Try


        Catch ex As Exception
            ' Errors that reach here are only written to the console; SendStatistics does not
            ' rethrow them.
            Console.WriteLine(String.Format("Se genero un error al enviar las estadísticas", ex.Message), ex)
        Finally
            If enableSending Then
                bitacoraDataLayer.ResetSendingStatistics()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Serializes one batch as a string of tags, one group per row, then GZip-compresses it and
    ''' Base64-encodes the bytes so the result can be passed as text to SaveStatistics. A Nothing or
    ''' empty table gives String.Empty.
    ''' </summary>
    Private Function getStatsString(ByVal ds As DataTable) As String
        Try
            Dim result As String = String.Empty
            If ds IsNot Nothing AndAlso ds.Rows.Count > 0 Then
                Dim str As New Text.StringBuilder("<Bitacora>")
                For Each row As DataRow In ds.Rows
                    ' Each row goes through the data layer's GetBitacora(DataRow) before its
                    ' fields are appended in a fixed order.
                    Dim bit As CLS_BitacoraInfo = bitacoraDataLayer.GetBitacora(row)

                    str.Append("<bit>")
                    str.AppendFormat("<id>{0}</id>", bit.Id)
                    ' The creation date is written with the fixed pattern yyyy-MM-ddTHH:mm:ss.
                    str.AppendFormat("<id>{0}</id>", bit.CreationDate.ToString("yyyy-MM-ddTHH:mm:ss"))
                    str.AppendFormat("<id>{0}</id>", Integer.Parse(bit.LogType))
                    str.AppendFormat("<id>{0}</id>", bit.Message)
                    str.AppendFormat("<id>{0}</id>", bit.ModuBita)
                    str.AppendFormat("<id>{0}</id>", bit.FormBita)
                    str.AppendFormat("<id>{0}</id>", bit.ElmtBita)
                    str.AppendFormat("<id>{0}</id>", bit.Version)
                    str.AppendFormat("<id>{0}</id>", bit.UsrNameBita)
                    ' Project code and license serial are global values repeated in every row,
                    ' using the same numeric-or-0 rule as PushBitacora.
                    str.AppendFormat("<id>{0}</id>", If(IsNumeric(PROCNASA.GLOBAL.CONFIG.ProjectCode), PROCNASA.GLOBAL.CONFIG.ProjectCode, 0))
                    str.AppendFormat("<serial>{0}</serial>", PROCNASA.GLOBAL.CONFIG.LicenseSerial)
                Next
                result = Convert.ToBase64String(PROCNASA.BusinessLayer.CLS_GZip.CompressString(str.ToString))
            End If
            Return result
        Catch ex As Exception
            ' Any failure, including one in GetBitacora(row), is rethrown with the original as
            ' inner exception. In SendStatistics it lands in the outer retry catch.
            Throw New Exception(String.Format("Error al comprimir el string {0}", ex.Message), ex)
        End Try
    End Function


    ''' <summary>
    ''' Actualiza las bitácoras como envíadas
    ''' </summary>
    Private Sub procSentStatistics(ByVal dt As DataTable, ByVal sentIds() As Integer)
        ' Sets ST to 1 on each row whose ID the service returned, then passes the whole table to
        ' UpdateSentAttempt, so unacknowledged rows are saved too with ST left as it was. For
        ' example, rows with ID 5, 6 and 7 and a reply of {5, 7} leave row 6 unmarked. A Nothing
        ' sentIds marks no row but still calls UpdateSentAttempt.
        Try
            For Each row As DataRow In dt.Rows
                If sentIds IsNot Nothing AndAlso sentIds.Contains(CInt(row("ID"))) Then
                    row("ST") = 1
                End If
            Next
            bitacoraDataLayer.UpdateSentAttempt(dt)
        Catch ex As Exception
            ' Wrapped with the original as inner exception; the inner catch in SendStatistics
            ' counts this as a failed save.
            Throw New Exception(String.Format("Error al actualizar la bitácora como enviada <{0}>", ex.Message), ex)
        End Try
    End Sub


    Private Sub procSentStatistics()
        bitacoraDataLayer.CleanSent()
    End Sub

End Class
End Namespace
