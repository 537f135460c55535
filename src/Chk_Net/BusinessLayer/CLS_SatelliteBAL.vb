' Exposes satellite program records and license checks, mostly by forwarding each call to a
' private CLS_SatelliteDAL whose connection string the ConnectionString property reads and writes.
' Serial key lookups go through CLS_LicenseServiceProxy instead of the DAL.
' VerifyProductExpiration combines the satellite list with the bitácora log: for a product well
' past expiration without a serial key, it writes a log entry, may warn the user, and blocks once
' enough earlier entries exist.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.ServiceReference.LicenseService
Imports LORVAVEX.PROCNASA

Namespace Chk_Net.BusinessLayer

  Public Class CLS_SatelliteBAL

    ''' <summary>
    ''' Reads and writes DALObject's connection string directly; no separate copy is held in this
    ''' class.
    ''' </summary>
    Property ConnectionString() As String
      Get
        Return DALObject.ConnectionString
      End Get
      Set(ByVal value As String)
        DALObject.ConnectionString = value
      End Set
    End Property

    Private DALObject As CLS_SatelliteDAL = New CLS_SatelliteDAL

    Function GetSatellite(ByVal ProgramCode As [String]) As CLS_SatelliteInfo
      Return DALObject.GetSatellite(ProgramCode)
    End Function
    Function GetSatellites() As List(Of CLS_SatelliteInfo)
      Return DALObject.GetSatellites()
    End Function
    Function GetSatellites(ByVal ConnectionString As String) As List(Of CLS_SatelliteInfo)
      Return DALObject.GetSatellites(ConnectionString)
    End Function
    Function GetAllSatellites() As List(Of CLS_SatelliteInfo)
      Return DALObject.GetAllSatellites()
    End Function
    Function RegisterSatellite(ByVal ProgramCode As [String], ByVal Version As [String]) As Boolean
      Return DALObject.RegisterSatellite(ProgramCode, Version)
    End Function
    Function RegisterSatellite(ByVal ProgramCode As [String], ByVal Version As [String], ByVal ExpirationDate As [DateTime]) As Boolean
      Return DALObject.RegisterSatellite(ProgramCode, Version, ExpirationDate)
    End Function
    Function RegisterSatelliteSerialKey(ByVal ProgramCode As [String], ByVal SerialKey As [String]) As Boolean
      Return DALObject.RegisterSatelliteSerialKey(ProgramCode, SerialKey)
    End Function
    Function RegisterSatelliteSerialKey(ByVal ProgramCode As [String], ByVal SerialKey As [String], ByVal ExpirationDate As [DateTime]) As Boolean
      Return DALObject.RegisterSatelliteSerialKey(ProgramCode, SerialKey, ExpirationDate)
    End Function
    Function UnregisterSatellite(ByVal ProgramCode As [String]) As Boolean
      Return DALObject.UnRegisterSatellite(ProgramCode)
    End Function

    Function GetSatelliteSerialKey(ByVal ProgramCode As [String], ByVal SerialKey As [String]) As CLS_SatelliteSerialKeyInfo

      ' LicenseServiceActive is called before the lookup, so the proxy's service check runs ahead
      ' of the serial key request.
      Dim BALObject As CLS_LicenseServiceProxy = New CLS_LicenseServiceProxy()

      BALObject.LicenseServiceActive()

      Return BALObject.GetSatelliteSerialKey(ProgramCode, SerialKey)

    End Function
    Function VerifyProductExpiration(ByVal ProgramCode As String) As Boolean

      Dim bRetVal As Boolean = True

      Dim dr As CLS_SatelliteInfo
      ' Queries through a fresh CLS_SatelliteBAL rather than this instance's DALObject, so a
      ' ConnectionString set on this object is not passed along.
      Dim SatelliteBAL As CLS_SatelliteBAL = New CLS_SatelliteBAL()

      Dim Satellites As List(Of CLS_SatelliteInfo) = SatelliteBAL.GetSatellites()

      If Satellites IsNot Nothing Then
        If Satellites.Count > 0 Then
          For Each dr In Satellites
            ' Program codes match ignoring surrounding spaces and letter case, and every matching
            ' record is checked, not just the first.
            If (dr.ProgramCode.Trim().ToUpper() = ProgramCode.Trim().ToUpper()) Then
              ' DateDiff counts whole days from ExpirationDate to now, so a product that expired
              ' 12 days ago gives 12 and qualifies, while one expired exactly 10 days ago does
              ' not. Records with a serial key are skipped.
              If (CInt(DateDiff(DateInterval.Day, dr.ExpirationDate, Now)) > 10 AndAlso dr.SerialKey = String.Empty) Then
                Dim sDetalle As String = String.Format("Vencimiento del producto {0}", ProgramCode)
                Dim bitacora As Estuder.BusinessLayer.CLS_Bitacora = New Estuder.BusinessLayer.CLS_Bitacora()
                ' Earlier expiration warnings for this product are the log entries of this type
                ' and detail text dated between the expiration date and now.
                Dim lstData As List(Of Estuder.EntityObjects.CLS_BitacoraInfo) = bitacora.GetBitacora(dr.ExpirationDate, Now, Estuder.EntityObjects.CLS_BitacoraInfo.eType.VencimientoProductoSNA, sDetalle)
                If (lstData IsNot Nothing) Then
                  ' The new entry is logged before the limit check, so a blocked call still adds
                  ' one.
                  bitacora_PushBitacoraVencimientoProducto(ProgramCode, sDetalle, lstData.Count + 1)

                  ' With two earlier entries, the occurrence is 3, so a message is shown and there
                  ' is no block. The next call finds three entries, passes occurrence 4 with no
                  ' message, and returns False.
                  If (lstData.Count >= 3) Then
                    Return False
                  End If
                Else
                  bitacora_PushBitacoraVencimientoProducto(ProgramCode, sDetalle, 1)
                End If

              End If
            End If
          Next
        End If
      End If

      ' Returns True unless some matching record hit the limit above. An empty or Nothing list
      ' also returns True.
      Return bRetVal
    End Function

    Private Function bitacora_PushBitacoraVencimientoProducto(ByVal ProgramCode As String, ByVal sDetalle As String, ByVal iOcurrencia As Integer) As Boolean
      Dim bitacora As Estuder.BusinessLayer.CLS_Bitacora = New Estuder.BusinessLayer.CLS_Bitacora()
      bitacora.PushBitacora(gUsuario, Estuder.EntityObjects.CLS_BitacoraInfo.eType.VencimientoProductoSNA, sDetalle)
      ' Only occurrences up to 3 show a message, and the occurrence number fills the days
      ' placeholder of the text.
      If (iOcurrencia <= 3) Then
        MessageBox.Show(String.Format("El producto {0} está por vencer." & vbCrLf & vbCrLf & "Aún le quedan {1} días. No olvide Renovar el Producto.", ProgramCode, iOcurrencia))
      End If
      Return True
    End Function

    Function UpdateSatellite(ByVal ProgramCode As [String], ByVal ExpirationDate As [DateTime], ByVal VerificationDate As [DateTime], ByVal LicenseEnabled As [Boolean]) As Integer
      Return DALObject.UpdateSatellite(ProgramCode, ExpirationDate, VerificationDate, LicenseEnabled)
    End Function
  End Class

End Namespace
