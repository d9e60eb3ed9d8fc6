' Stand-in for the ConnectShip (Progistics) XML server: HTTP on 127.0.0.1:8003 (the port in
' stubs/embedded-data.txt, offset 24) at the path that Progistics.XmlClient posts to. It prints each
' transaction it receives and answers with XML built from it: a <name>Response element for the
' request's root element <name> (or for an empty request), carrying status 0 and the request's
' element count and size.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Class ConnectShipHost

    Public Shared Sub Start()
        Program.ServeHttp("http://127.0.0.1:8003/Progistics/XML_Processor/Server/", AddressOf Serve)
        Program.Log("connectship", "listening on http://127.0.0.1:8003/Progistics/XML_Processor/Server/XMLProcDLL.asp")
    End Sub

    Private Shared Sub Serve(ByVal context As HttpListenerContext)
        Dim body As Byte()
        Using stream As New MemoryStream()
            context.Request.InputStream.CopyTo(stream)
            body = stream.ToArray()
        End Using
        ' Requests are sent in UTF-16 (Progistics.XmlClient).
        Dim request As String = Encoding.Unicode.GetString(body).TrimStart(ChrW(&HFEFF))
        Program.Log("connectship", String.Format("transaction ({0} bytes): {1}", body.Length, request))
        Dim name As String = "Empty"
        Dim elements As Integer = 0
        If request.Trim() <> "" Then
            Try
                Dim doc As New XmlDocument()
                doc.LoadXml(request)
                name = doc.DocumentElement.LocalName
                elements = doc.GetElementsByTagName("*").Count
            Catch ex As XmlException
                name = "Unreadable"
            End Try
        End If
        Dim reply As New StringBuilder()
        Using writer = XmlWriter.Create(reply, New XmlWriterSettings With {.OmitXmlDeclaration = True})
            writer.WriteStartElement(name & "Response")
            writer.WriteElementString("StatusCode", "0")
            writer.WriteElementString("StatusText", "OK")
            writer.WriteElementString("Elements", elements.ToString())
            writer.WriteElementString("Bytes", body.Length.ToString())
            writer.WriteEndElement()
        End Using
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply.ToString())
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

End Class
