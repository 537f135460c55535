' Part of the vendor web-services stand-in: reading and answering SOAP 1.1 messages.

Module Soap

    Private ReadOnly Envelope As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"

    ''' <summary>The operation element of the request: the first element of the SOAP body.</summary>
    Function ReadOperation(context As HttpListenerContext) As XElement
        Return XDocument.Load(context.Request.InputStream).Root.Element(Envelope + "Body").Elements().First()
    End Function

    ''' <summary>Answers the operation with its result (Nothing for an operation without one).</summary>
    Sub Reply(context As HttpListenerContext, operation As XElement, result As Object)
        Dim ns As XNamespace = operation.Name.Namespace
        Write(context, 200, New XElement(ns + (operation.Name.LocalName & "Response"), New XElement(ns + (operation.Name.LocalName & "Result"), result)))
    End Sub

    Sub Fault(context As HttpListenerContext, message As String)
        Write(context, 500, New XElement(Envelope + "Fault", New XElement("faultcode", "soap:Server"), New XElement("faultstring", message), New XElement("detail")))
    End Sub

    Private Sub Write(context As HttpListenerContext, status As Integer, body As XElement)
        context.Response.StatusCode = status
        context.Response.ContentType = "text/xml; charset=utf-8"
        Dim message As New XElement(Envelope + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Envelope), New XElement(Envelope + "Body", body))
        Using writer As New IO.StreamWriter(context.Response.OutputStream, New Text.UTF8Encoding(False))
            message.Save(writer)
        End Using
    End Sub

End Module
