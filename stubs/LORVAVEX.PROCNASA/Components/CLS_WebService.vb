' Stand-in for the vendor framework's hand-built web-service call (LORVAVEX.PROCNASA.Components.CLS_WebService):
' a SOAP 1.1 POST over HTTP.
Imports System.IO
Imports System.Net
Imports System.Xml.Linq

Namespace Components

    Public Class CLS_WebService

        Public Class SOAP

            Private Shared ReadOnly Envelope As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
            Private ReadOnly mUrl As String

            Public Sub New(Url As String)
                mUrl = Url
            End Sub

            ''' <summary>
            ''' Posts the request and hands back the content of the response element (the method's
            ''' result); a SOAP fault comes back as ResponseExceptionInfo with the fault as the response.
            ''' </summary>
            Public Function Invoke(Request As WsRequestInfo) As WsResponseInfo
                Dim ns As XNamespace = Request.SoapAction.Substring(0, Request.SoapAction.LastIndexOf("/"c) + 1)
                Dim header As New XElement(ns + Request.HeaderName, Request.HeaderParams.Select(Function(p) New XElement(ns + p.Key, p.Value)))
                Dim body As New XElement(ns + Request.MethodName, Request.Params.Select(Function(p) New XElement(ns + p.Key, p.Value)))
                Dim message As New XElement(Envelope + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Envelope),
                                            New XElement(Envelope + "Header", header), New XElement(Envelope + "Body", body))

                Dim web As HttpWebRequest = CType(WebRequest.Create(mUrl), HttpWebRequest)
                web.Method = "POST"
                web.ContentType = "text/xml; charset=utf-8"
                web.Headers.Add("SOAPAction", """" & Request.SoapAction & """")
                Using stream As Stream = web.GetRequestStream()
                    message.Save(stream)
                End Using

                Dim response As HttpWebResponse
                Try
                    response = CType(web.GetResponse(), HttpWebResponse)
                Catch ex As WebException When ex.Response IsNot Nothing
                    response = CType(ex.Response, HttpWebResponse)
                End Try
                Using response
                    Dim result As XElement = XDocument.Load(response.GetResponseStream()).Root.Element(Envelope + "Body").Elements().First()
                    If result.Name = Envelope + "Fault" Then
                        Return New WsResponseInfo With {.ResponseString = result.ToString(),
                                                        .ResponseExceptionInfo = New WsExceptionInfo With {.Status = response.StatusCode, .Message = CStr(result.Element("faultstring"))}}
                    End If
                    Return New WsResponseInfo With {.ResponseString = String.Concat(result.Nodes())}
                End Using
            End Function

            Public Class WsRequestInfo
                Public Property SoapAction As String
                Public Property MethodName As String
                Public Property HeaderName As String
                Public Property Params As Dictionary(Of String, String)
                Public Property HeaderParams As Dictionary(Of String, String)
            End Class

            Public Class WsResponseInfo
                Public Property ResponseString As String
                Public Property ResponseExceptionInfo As WsExceptionInfo
            End Class

            Public Class WsExceptionInfo
                Public Property Status As HttpStatusCode
                Public Property Message As String
            End Class

        End Class

    End Class

End Namespace
