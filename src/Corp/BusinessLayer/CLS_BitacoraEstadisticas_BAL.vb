' Stores usage-log entries through the DAL and ships them in batches to a statistics WCF service.
' PushBitacora writes one entry, tagging it with machine name, product name and a license serial.
' SendStatistics reads batches with GetTopBitacora, turns each into compressed text with
' GetStringStatistics, sends it with SaveStatistics, marks the ids the server returns through
' UpdateSentStatistics and finishes with CleanSent. Every step goes through the single _DAL
' instance, so ConnectionString is where a caller points this object at a database.
#Region " Imports "

Imports LORVAVEX.MINETRA.CoreFoundation.Corp.DataLayer
Imports System.ServiceModel
Imports LORVAVEX.MINETRA.CoreFoundation.Corp.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.Components
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.StatisticalService
Imports System.Threading

#End Region

Namespace Corp.BusinessLayer
''' <summary>
''' Permite consultar, insertar, actualizar y eliminar informacion de la bitacora de estadísticas Corp
''' </summary>
Public Class CLS_BitacoraEstadisticas_BAL

#Region " Attributes "

    ''' <summary>
    ''' One DAL object serves every call here, so a connection string set through ConnectionString
    ''' applies to inserts, batch reads, sent-flag updates and CleanSent alike.
    ''' </summary>
    Private _DAL As New CLS_BitacoraEstadisticas_DAL
    Public Property ConnectionString() As String
        Get
            Return _DAL.ConnectionString
        End Get
        Set(ByVal value As String)
            _DAL.ConnectionString = value
        End Set
    End Property

#End Region

#Region " Functions "

    ''' <summary>
    ''' Graba informacion de la bitacora.
    ''' </summary>
    ''' <param name="User">Usuario que genera el registro de bitacora.</param>
    ''' <returns>Un entero como resultado de la transaccion.</returns>
    Public Function PushBitacora(ByVal User As CLS_USUARIO,
                                 ByVal LogType As CLS_BitacoraInfo.eType,
                                 ByVal LogMessage As String,
                                 ByVal formName As String,
                                 ByVal element As CLS_OptionTypeInfo.eMinetraElement,
                                 ByVal ProjectId As Integer
                                 ) As Int32
        ' The corporate license serial is the default. When not loading from DbMinetra, the local
        ' configuration's serial is used instead.
        Dim sLicense As String = [GLOBAL].CONFIG_CORP.LicenseSerial
        If Not [GLOBAL].LoadFromDbMinetra Then
            sLicense = [GLOBAL].CONFIG.LicenseSerial
        End If

        ' Besides the caller's values, the entry gets the Windows Forms machine name, the product
        ' name from [GLOBAL], a fixed text and the license chosen above; the DAL's Int32 result is
        ' returned unchanged.
        Return _DAL.PushBitacora(User, LogType, LogMessage, Windows.Forms.SystemInformation.ComputerName, [GLOBAL].SateliteProductName, formName, element, ProjectId, aox(1960343707), sLicense)
    End Function

    Public Sub SendStatistics()
        Try
            ' TimeSpan.Parse runs on fixed texts; a malformed value throws before any call to the
            ' service and ends in the outer Catch.
            Dim SupportServiceModel As New CLS_SupportServiceModel(aox(1960343725))
            SupportServiceModel.WSHttpBinding_.SendTimeout = TimeSpan.Parse(aox(1960343755))
            SupportServiceModel.WSHttpBinding_.CloseTimeout = TimeSpan.Parse(aox(1960343772))
            SupportServiceModel.WSHttpBinding_.OpenTimeout = TimeSpan.Parse(aox(1960343789))

            Dim Credentials = New StatisticsCredentials

            Dim service As New LORVAVEX.MINETRA.CoreFoundation.StatisticalService.ServiceClient(SupportServiceModel.WSHttpBinding_, SupportServiceModel.EndpointAddress_)
            service.ClientCredentials.UserName.UserName = Credentials.GetUserName()
            service.ClientCredentials.UserName.Password = Credentials.GetPassword()

            Dim tries As Integer
            Try
                ' Obtiene el top de registros
                tries = 3
                While tries > 0
                    Try
                        Dim dt As DataTable = _DAL.GetTopBitacora()
                        ' An empty or null batch is the normal exit: after each successful send
                        ' the loop takes another batch until GetTopBitacora returns no rows.
                        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit While

                        ' Arma la cadena que será grabada en la bitácora del servidor
                        Dim Statistics As String = GetStringStatistics(dt)

                        ' Guarda los registros
                        Dim internalTries = 3
                        ' Each batch is sent up to three times with 60-second pauses, so a batch
                        ' that keeps failing blocks the thread for at least two minutes.
                        While internalTries > 0
                            Try
                                ' The server returns the ids it stored; an exception from
                                ' UpdateSentStatistics is also caught below, so the same batch is
                                ' sent again.
                                Dim succeed As Integer() = service.SaveStatistics(Statistics)

                                ' Actualiza el registro
                                UpdateSentStatistics(dt, succeed)
                                Exit While
                            Catch ex As Exception
                                internalTries -= 1
                                ' A matching inner-exception text stops sending at once; this and
                                ' the exhausted-retries Return both skip CleanSent, though Finally
                                ' still closes or aborts the client.
                                If ex.InnerException IsNot Nothing _
                            AndAlso ex.InnerException.Message.ToUpper().Trim() = aox(1960343806) Then
                                    Return
                                ElseIf internalTries > 0 Then
                                    Thread.Sleep(60000)
                                Else
                                    Return
                                End If
                            End Try
                        End While
                    Catch
                        tries -= 1
                        If tries > 0 Then
                            Thread.Sleep(60000)
                        End If
                    End Try
                End While

                ' Limpia los registros transferidos
                CleanSent()
            Finally
                ' Close is used only on an Opened channel; a faulted or unopened client is
                ' aborted, since Close on a faulted WCF channel throws.
                If service.State = ServiceModel.CommunicationState.Opened Then
                    service.Close()
                Else
                    service.Abort()
                End If
            End Try
        Catch ex As Exception
            ' Every failure, including timeout parsing and CleanSent, reaches callers as one
            ' exception with a formatted message and the original kept as InnerException.
            Throw New Exception(String.Format(aox(1960343583), ex.Message), ex)
        End Try
    End Sub

    Private Function GetStringStatistics(ByVal DtBitacora As DataTable) As String
        Try
            Dim BitacoraInfo As CLS_BitacoraEstadisticas_Info

            Dim strStatistics As String = String.Empty

            If Not DtBitacora Is Nothing AndAlso DtBitacora.Rows.Count > 0 Then

                Dim data As New StringBuilder(aox(1960343605))
                ' Each row is mapped by the DAL and written as one record: an opening text, ten
                ' fields sharing one format, then the license with a different closing format.
                For Each Row As DataRow In DtBitacora.Rows

                    ' Obtener el objeto de la bitácora
                    BitacoraInfo = _DAL.GetBitacora(Row)

                    data.Append(aox(1960344485))
                    ' Creamos columnas
                    data.AppendFormat(aox(1960344489), BitacoraInfo.Id)
                    data.AppendFormat(aox(1960344489), BitacoraInfo.CreationDate.ToString(aox(1960344510)))
                    data.AppendFormat(aox(1960344489), Integer.Parse(BitacoraInfo.LogType))
                    data.AppendFormat(aox(1960344489), BitacoraInfo.Message)
                    data.AppendFormat(aox(1960344489), BitacoraInfo.ModuBita)
                    data.AppendFormat(aox(1960344489), BitacoraInfo.FormBita)
                    data.AppendFormat(aox(1960344489), BitacoraInfo.ElmtBita)
                    data.AppendFormat(aox(1960344489), BitacoraInfo.Version)
                    data.AppendFormat(aox(1960344489), BitacoraInfo.UsrNameBita)
                    data.AppendFormat(aox(1960344489), BitacoraInfo.ProjectId)
                    data.AppendFormat(aox(1960315986), BitacoraInfo.License)
                Next

                ' Terminamos los datos de la Bitacora y creamos el nuevo registro.
                strStatistics = Convert.ToBase64String(CLS_GZip.CompressString(data.ToString()))

            End If

            Return strStatistics
        Catch ex As Exception
            Throw New Exception(String.Format(aox(1960344532), ex.Message), ex)
        End Try
    End Function

    Private Sub UpdateSentStatistics(ByVal DtBitacora As DataTable, ByVal Succeed() As Integer)
        Try
            ' Obtiene los registros que fueron grabados
            For Each Row As DataRow In DtBitacora.Rows
                ' Rows whose id appears in the server's array get their flag column set to 1,
                ' others keep theirs; a null array marks nothing, and the whole table still goes
                ' to UpdateSentAttempt.
                If Succeed IsNot Nothing AndAlso Succeed.Contains(CType(Row(aox(1960344724)), Integer)) Then
                    Row(aox(1960344561)) = 1
                End If
            Next

            ' Actualiza los registros
            _DAL.UpdateSentAttempt(DtBitacora)
        Catch ex As Exception
            Throw New Exception(String.Format(aox(1960344323), ex.Message), ex)
        End Try
    End Sub

    Private Sub CleanSent()
        ' SendStatistics reaches this only when the batch loop ends without an early Return.
        _DAL.CleanSent()
    End Sub

#End Region

End Class
End Namespace
