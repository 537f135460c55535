Imports System.ComponentModel
Imports System.Web.Services.Protocols
Imports LORVAVEX.MINETRA.CoreFoundation.ProductsService

''' <summary>
''' The products web-service client against its stand-in: HelloWorld answers, the rest is refused.
''' </summary>
Public Class ProductsServiceTests
    Implements IClassFixture(Of VendorServicesHost)

    ''' <summary>
    ''' xUnit builds this fixture once and shares it across both tests of the class, and each test
    ''' instance calls Use on it from its constructor, so this runs before every test body.
    ''' </summary>
    Public Sub New(Services As VendorServicesHost)
        Services.Use()
    End Sub

    <Fact>
    Public Sub EachOperationReachesTheService()
        Using service As New Service
            ' HelloWorld is the only operation expected to answer normally.
            Assert.Equal("Hello World", service.HelloWorld())
            ' Each entry pairs an operation name with a call using sample arguments, so one loop
            ' can check every refused operation in the same way.
            Dim refused As New Dictionary(Of String, Action) From {
                {"GetProductos", Sub() service.GetProductos("SERIAL", 7)},
                {"GetLastProducts", Sub() service.GetLastProducts("SERIAL", 7)},
                {"GetInstalacion", Sub() service.GetInstalacion("SAT1", "1.0")},
                {"GetHistorialVersiones", Sub() service.GetHistorialVersiones("SAT1", "1.0", "2.0")},
                {"RegisterProductVersion", Sub() service.RegisterProductVersion(7, "SAT1", "2.0")}
            }
            For Each c In refused
                ' Assert.Throws returns the caught SoapException, and its message must begin with
                ' the operation's own name inside the refusal text.
                Assert.StartsWith(String.Format("Operación {0} rechazada", c.Key), Assert.Throws(Of SoapException)(c.Value).Message)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub EachAsynchronousOperationCompletesWithItsEvent()
        Using service As New Service
            ' Completion events may be raised on other threads, so results go into a concurrent
            ' dictionary keyed by the UserState passed to each Async call.
            Dim outcomes As New Concurrent.ConcurrentDictionary(Of Object, AsyncCompletedEventArgs)
            ' One count per started operation: six calls, six signals.
            Dim done As New Threading.CountdownEvent(6)
            Dim completed = Sub(sender As Object, e As AsyncCompletedEventArgs)
                                outcomes(e.UserState) = e
                                done.Signal()
                            End Sub
            ' Each completed event has its own handler type, so a lambda per event adapts the
            ' shared handler to it.
            AddHandler service.HelloWorldCompleted, Sub(s, e) completed(s, e)
            AddHandler service.GetProductosCompleted, Sub(s, e) completed(s, e)
            AddHandler service.GetLastProductsCompleted, Sub(s, e) completed(s, e)
            AddHandler service.GetInstalacionCompleted, Sub(s, e) completed(s, e)
            AddHandler service.GetHistorialVersionesCompleted, Sub(s, e) completed(s, e)
            AddHandler service.RegisterProductVersionCompleted, Sub(s, e) completed(s, e)
            service.HelloWorldAsync("HelloWorld")
            service.GetProductosAsync("SERIAL", 7, "GetProductos")
            service.GetLastProductsAsync("SERIAL", 7, "GetLastProducts")
            service.GetInstalacionAsync("SAT1", "1.0", "GetInstalacion")
            service.GetHistorialVersionesAsync("SAT1", "1.0", "2.0", "GetHistorialVersiones")
            service.RegisterProductVersionAsync(7, "SAT1", "2.0", "RegisterProductVersion")
            ' Waits at most 30 seconds; a missing completion fails the test instead of hanging it.
            Assert.True(done.Wait(30000))

            Assert.Equal("Hello World", CType(outcomes("HelloWorld"), HelloWorldCompletedEventArgs).Result)
            For Each operation In {"GetProductos", "GetLastProducts", "GetInstalacion", "GetHistorialVersiones", "RegisterProductVersion"}
                Assert.StartsWith(String.Format("Operación {0} rechazada", operation), outcomes(operation).Error.Message)
            Next
            ' For a failed call, reading Result rethrows the stored error wrapped in a
            ' TargetInvocationException rather than returning a value.
            Assert.Throws(Of Reflection.TargetInvocationException)(Function() CType(outcomes("GetProductos"), GetProductosCompletedEventArgs).Result)
        End Using
    End Sub

End Class
