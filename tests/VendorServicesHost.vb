Imports System.Net
Imports System.Net.Sockets
Imports LORVAVEX.MINETRA.CoreFoundation.My

''' <summary>
''' Runs the vendor web-services stand-in (stubs/VendorServices, built beside the tests) under mono on a
''' free 127.0.0.1 port until disposed, and points the library's service settings at it or nowhere.
''' </summary>
Public Class VendorServicesHost
    Implements IDisposable

    Private ReadOnly mProcess As Process

    Public ReadOnly Property Url As String

    Public Sub New()
        Dim port As Integer = FreePort()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VendorServices.exe")
        mProcess = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1}", exe, port)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        mProcess.StandardOutput.ReadLine() ' "listening on …" once it serves
        Url = "http://127.0.0.1:" & port
    End Sub

    ''' <summary>Points the settings at the stand-in; the first licence service at the path given.</summary>
    Public Sub Use(Optional LicenseServicePath As String = "MinetraLicenseService")
        PointAt(Url, LicenseServicePath)
    End Sub

    ''' <summary>Points the settings at a port where nothing listens.</summary>
    Public Shared Sub UseNone()
        PointAt("http://127.0.0.1:" & FreePort(), "MinetraLicenseService")
    End Sub

    Private Shared Sub PointAt(BaseUrl As String, LicenseServicePath As String)
        MySettings.Default("MinetraLicenseService_Service") = BaseUrl & "/" & LicenseServicePath & "/Service.asmx"
        MySettings.Default("MinetraMxLicenseService_Service") = BaseUrl & "/MinetraMxLicenseService/Service.asmx"
        MySettings.Default("PrivoRia_v5_2_3_7_ProductsService_Service") = BaseUrl & "/ProductsService/Service.asmx"
    End Sub

    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Try
            Return CType(probe.LocalEndpoint, IPEndPoint).Port
        Finally
            probe.Stop()
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mProcess.Kill()
        mProcess.WaitForExit()
    End Sub

End Class
