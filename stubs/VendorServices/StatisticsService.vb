' Part of the vendor web-services stand-in: the statistics service (SOAP 1.2 with WS-Addressing, as its
' WCF client sends it). SaveStatistics unpacks the Base64 GZip payload of log rows and answers with the
' ids of the rows it carries (the first <id> after each <bit>).
Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions

Module StatisticsService

    Private ReadOnly Soap12 As XNamespace = "http://www.w3.org/2003/05/soap-envelope"
    Private ReadOnly Addressing As XNamespace = "http://www.w3.org/2005/08/addressing"
    Private ReadOnly Tempuri As XNamespace = "http://tempuri.org/"
    Private ReadOnly Arrays As XNamespace = "http://schemas.microsoft.com/2003/10/Serialization/Arrays"

    Sub Serve(context As HttpListenerContext)
        Dim request = XDocument.Load(context.Request.InputStream)
        Dim text As String
        Using zip As New GZipStream(New MemoryStream(Convert.FromBase64String(request.Descendants(Tempuri + "data").First.Value)), CompressionMode.Decompress), reader As New StreamReader(zip)
            text = reader.ReadToEnd
        End Using
        Dim ids = Regex.Matches(text, "<bit><id>(\d+)</id>").Cast(Of Match).Select(Function(m) New XElement(Arrays + "int", m.Groups(1).Value))
        Dim reply As New XElement(Soap12 + "Envelope", New XAttribute(XNamespace.Xmlns + "s", Soap12), New XAttribute(XNamespace.Xmlns + "a", Addressing),
            New XElement(Soap12 + "Header",
                New XElement(Addressing + "Action", New XAttribute(Soap12 + "mustUnderstand", "1"), "http://tempuri.org/IService/SaveStatisticsResponse"),
                New XElement(Addressing + "RelatesTo", request.Descendants(Addressing + "MessageID").First.Value)),
            New XElement(Soap12 + "Body", New XElement(Tempuri + "SaveStatisticsResponse", New XElement(Tempuri + "SaveStatisticsResult", ids))))
        context.Response.ContentType = "application/soap+xml; charset=utf-8"
        Using writer As New StreamWriter(context.Response.OutputStream, New Text.UTF8Encoding(False))
            reply.Save(writer)
        End Using
    End Sub

End Module
