' Stand-in for the vendor's statistics service: SaveStatistics takes the Base64 GZip payload of log
' rows and answers with the ids of the rows it carries (the first <id> after each <bit>).
Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Module StatisticsService

    Private ReadOnly Soap12 As XNamespace = "http://www.w3.org/2003/05/soap-envelope"
    Private ReadOnly Addressing As XNamespace = "http://www.w3.org/2005/08/addressing"
    Private ReadOnly Tempuri As XNamespace = "http://tempuri.org/"
    Private ReadOnly Arrays As XNamespace = "http://schemas.microsoft.com/2003/10/Serialization/Arrays"

    ''' <summary>The SOAP 1.2 reply to a SaveStatistics request.</summary>
    Function Answer(Request As String) As String
        Dim envelope = XDocument.Parse(Request)
        Dim data As String = envelope.Descendants(Tempuri + "data").First.Value
        Dim text As String
        Using zip As New GZipStream(New MemoryStream(Convert.FromBase64String(data)), CompressionMode.Decompress), reader As New StreamReader(zip)
            text = reader.ReadToEnd
        End Using
        Dim ids = Regex.Matches(text, "<bit><id>(\d+)</id>").Cast(Of Match).Select(Function(m) New XElement(Arrays + "int", m.Groups(1).Value))
        Dim messageId = envelope.Descendants(Addressing + "MessageID").FirstOrDefault
        Return New XDocument(New XElement(Soap12 + "Envelope", New XAttribute(XNamespace.Xmlns + "s", Soap12.NamespaceName), New XAttribute(XNamespace.Xmlns + "a", Addressing.NamespaceName),
            New XElement(Soap12 + "Header",
                New XElement(Addressing + "Action", New XAttribute(Soap12 + "mustUnderstand", "1"), "http://tempuri.org/IService/SaveStatisticsResponse"),
                If(messageId Is Nothing, Nothing, New XElement(Addressing + "RelatesTo", messageId.Value))),
            New XElement(Soap12 + "Body", New XElement(Tempuri + "SaveStatisticsResponse", New XElement(Tempuri + "SaveStatisticsResult", ids))))).ToString(SaveOptions.DisableFormatting)
    End Function

End Module
