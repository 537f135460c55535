' Part of the vendor web-services stand-in: the licence services and the products service. HelloWorld
' answers; every other operation is refused with a SOAP fault, as a licence server that grants nothing.

Module RefusingService

    Sub Serve(context As HttpListenerContext)
        Dim operation As XElement = Soap.ReadOperation(context)
        If operation.Name.LocalName = "HelloWorld" Then
            Soap.Reply(context, operation, "Hello World")
        Else
            Soap.Fault(context, String.Format("Operación {0} rechazada: el servicio no concede licencias.", operation.Name.LocalName))
        End If
    End Sub

End Module
