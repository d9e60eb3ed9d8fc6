' Stand-in for SAP: the delivery and document-item web services, the status ping and SAP AII, on
' HTTP at 127.0.0.1:8002. Deliveries come from stubs/data/sap/<delivery number>.xml (the five
' tables of Z_GET_DELIVERY_RFID_NEW); an unknown number gives empty tables. The document items are
' the delivery's own items. Each PML observation is answered, and SAP's reply (a directmessage
' carrying the observation id, the reader id, a message number and a status code) is then posted
' to the program's listener at http://127.0.0.1:8001/. Console command "refuse" makes the next
' reply SAP's refusal.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml

Public Class SapHost

    Private Const DirectMessageNs As String = "urn:sap-com:aii:directmessage"
    Private Const ReplyUrl As String = "http://127.0.0.1:8001/"
    ' SAP's message numbers: goods issued to the customer, and observation refused.
    Private Const MsgGoodsIssued As Integer = 999
    Private Const MsgRefused As Integer = 101
    Private Shared mRefuseNext As Boolean
    Private Shared mMessageId As Integer

    Public Shared Sub Start()
        Program.ServeHttp("http://127.0.0.1:8002/", AddressOf Serve)
        Program.Commands("refuse") = Sub(args) mRefuseNext = True
        Program.Log("sap", "listening on http://127.0.0.1:8002/")
    End Sub

    Private Shared Sub Serve(ByVal context As HttpListenerContext)
        Try
            Dim body As String
            Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                body = reader.ReadToEnd()
            End Using
            Dim doc As New XmlDocument()
            doc.LoadXml(body)
            Dim request As XmlElement = doc.DocumentElement
            If request.LocalName = "Envelope" Then request = CType(doc.GetElementsByTagName("Body", request.NamespaceURI)(0).FirstChild, XmlElement)
            Select Case request.LocalName
                Case "ZwsDocGet"
                    Dim docNum As String = request("IvBtdExtid").InnerText
                    Program.Log("sap", "delivery " & docNum)
                    Respond(context, SoapResponse("ZwsDocGetResponse", "urn:sap-com:document:sap:soap:functions:mc-style", String.Concat(
                            From table In DeliveryTables(docNum) Select table.OuterXml)))
                Case "ZWS_DOC_ITEM"
                    Dim docNum As String = request("IV_BTD_EXTID").InnerText
                    Program.Log("sap", "document items " & docNum)
                    Dim items As New StringBuilder("<T_DOC_ITEM>")
                    For Each item As XmlElement In DeliveryTables(docNum)(2).ChildNodes.OfType(Of XmlElement)()
                        items.Append("<item>")
                        For Each field As XmlElement In item.ChildNodes.OfType(Of XmlElement)()
                            Dim name As String = Regex.Replace(field.LocalName, "(?<=[a-z])([A-Z])", "_$1").ToUpperInvariant()
                            items.Append("<" & name & ">" & SecurityElement(field.InnerText) & "</" & name & ">")
                        Next
                        items.Append("</item>")
                    Next
                    Respond(context, SoapResponse("ZWS_DOC_ITEMResponse", "urn:sap-com:document:sap:rfc:functions", items.Append("</T_DOC_ITEM>").ToString()))
                Case "statusPing"
                    Program.Log("sap", "status ping")
                    Respond(context, SoapResponse("statusPingResponse", "urn:sap.rfid.pelrebex.com", "<return>SUCCESS</return>"))
                Case "pml"
                    Observe(context, doc)
                Case Else
                    Program.Log("sap", "unknown request " & request.LocalName)
                    context.Response.StatusCode = 500
                    context.Response.Close()
            End Select
        Catch ex As Exception
            Program.Log("sap", "error: " & ex.Message)
            context.Response.StatusCode = 500
            context.Response.Close()
        End Try
    End Sub

    ' The five tables of a delivery: addresses, documents, items, text lines, LIPS rows.
    Private Shared Function DeliveryTables(ByVal docNum As String) As List(Of XmlElement)
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sap", Path.GetFileName(docNum) & ".xml")
        Dim data As New XmlDocument()
        data.LoadXml(If(IO.File.Exists(file), IO.File.ReadAllText(file), "<delivery><TAddr/><TDmDoc/><TDocItem/><TLines/><TZlips/></delivery>"))
        Return data.DocumentElement.ChildNodes.OfType(Of XmlElement)().ToList()
    End Function

    Private Shared Function SecurityElement(ByVal text As String) As String
        Return System.Security.SecurityElement.Escape(text)
    End Function

    Private Shared Function SoapResponse(ByVal element As String, ByVal ns As String, ByVal content As String) As String
        Return "<soap-env:Envelope xmlns:soap-env=""http://schemas.xmlsoap.org/soap/envelope/""><soap-env:Body>" &
               "<n0:" & element & " xmlns:n0=""" & ns & """>" & content & "</n0:" & element & "></soap-env:Body></soap-env:Envelope>"
    End Function

    Private Shared Sub Respond(ByVal context As HttpListenerContext, ByVal xml As String)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(xml)
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ' Answers a PML observation, then posts SAP's reply to the program's listener.
    Private Shared Sub Observe(ByVal context As HttpListenerContext, ByVal pml As XmlDocument)
        Dim ns As New XmlNamespaceManager(pml.NameTable)
        ns.AddNamespace("p", "urn:epcglobal:pml:xsd:1")
        Dim obsId As String = pml.SelectSingleNode("//p:observation/p:id/@rid", ns).Value
        Dim command As String = pml.SelectSingleNode("//p:observation/p:command", ns).InnerText
        ' A load or force-complete names its reader in the document's upd label instead.
        Dim readerId As String = If(pml.SelectSingleNode("//p:readers/p:reader/@rid", ns), pml.SelectSingleNode("//p:upd/@label", ns))?.Value
        Dim tags As Integer = pml.SelectNodes("//p:aii", ns).Count
        Program.Log("sap", String.Format("observation {0} from {1}: command ""{2}"", {3} tag(s)", obsId, readerId, command, tags))
        Respond(context, "<html><body></body></html>")

        Dim refused As Boolean = mRefuseNext
        mRefuseNext = False
        Dim messageNum As Integer = If(refused, MsgRefused, MsgGoodsIssued)
        Dim message As String = If(refused, "Observation refused", "Goods issued to customer")
        Dim messageId As Integer = Interlocked.Increment(mMessageId)
        Dim reply As String = String.Format(
            "<directmessage:message xmlns:directmessage=""{0}""><directmessage:header id=""{1}""/>" &
            "<directmessage:extParameters><directmessage:p key=""message"">{2}</directmessage:p>" &
            "<directmessage:p key=""messageid"">{3}</directmessage:p><directmessage:p key=""messagenum"">{4}</directmessage:p></directmessage:extParameters>" &
            "<directmessage:process rid=""{5}"">{6}</directmessage:process></directmessage:message>",
            DirectMessageNs, SecurityElement(obsId), message, messageId, messageNum, SecurityElement(readerId), If(refused, "ERROR", "OK"))
        Try
            Using client As New WebClient()
                client.Headers(HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
                client.UploadString(ReplyUrl, reply)
            End Using
            Program.Log("sap", String.Format("reply {0} to {1}: message {2}", messageId, obsId, messageNum))
        Catch ex As Exception
            Program.Log("sap", "reply to " & obsId & " not delivered: " & ex.Message)
        End Try
    End Sub

End Class
