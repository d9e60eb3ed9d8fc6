Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net
Imports Outbound_Verify.Progistics
Imports Outbound_Verify.Progistics.Constants
Imports RenleTro.Logger
Imports RenleTro.Logger.AppLogger

Namespace Progistics

Public Class XmlClient

  Public Const XMLSERVER_DEFAULT_PORT_NUMBER As Integer = 80
  Public Const XMLSERVER_URI_PATH As String = "/Progistics/XML_Processor/Server/XMLProcDLL.asp"

  Private c_sHostNameOrIPAdrs As String
  Private c_iPortNumber As Integer
  Private c_sUri As String
  Private c_iKeepAliveTimeout As Integer
  Private c_bLastExecuteStatus As Boolean
  Private c_sLastExecuteErrMsg As String
  Private c_tsLastExecuteElapsedTimespan As TimeSpan

  Sub New(ByVal HostNameOrIPAdrs As String, ByVal PortNumber As Integer)
    Me.HostNameOrIPAdrs = HostNameOrIPAdrs
    Me.PortNumber = PortNumber
  End Sub

  ReadOnly Property Uri() As String
    Get
      Return c_sUri
    End Get
  End Property

  ReadOnly Property LastExecuteStatus() As Boolean
    Get
      Return c_bLastExecuteStatus
    End Get
  End Property

  ReadOnly Property LastExecuteErrorMsg() As String
    Get
      Return c_sLastExecuteErrMsg
    End Get
  End Property

  ReadOnly Property LastExecuteElapsedTime() As TimeSpan
    Get
      Return c_tsLastExecuteElapsedTimespan
    End Get
  End Property

  Property HostNameOrIPAdrs() As String
    Get
      Return c_sHostNameOrIPAdrs
    End Get
    Set(ByVal value As String)
      ' The host is trimmed so stray spaces never reach the UriBuilder.
      c_sHostNameOrIPAdrs = Trim(value)
    End Set
  End Property

  Property PortNumber() As Integer
    Get
      Return c_iPortNumber
    End Get
    Set(ByVal value As Integer)
      c_iPortNumber = value
    End Set
  End Property

  Property KeepAliveTimeout() As Integer
    Get
      Return c_iKeepAliveTimeout
    End Get
    Set(ByVal value As Integer)
      c_iKeepAliveTimeout = value
    End Set
  End Property

  ''' <summary>
  ''' Posts ReqText and returns True only when a reply body was read into RespText. Timeout is in
  ''' milliseconds (30000 = 30 s) and applies to both the request stream and the response.
  ''' </summary>
  Function ExecuteTransaction(ByVal ReqText As String, ByRef RespText As String, Optional ByVal Timeout As Integer = 30000) As Boolean
    Dim dtBegin As Date
    Dim bytaReqData As Byte()
    Dim strmReq As IO.Stream
    Dim strmResp As IO.Stream
    Dim strmRdr As StreamReader
    Dim objXmlProcUri As UriBuilder
    Dim objHttpWebReq As HttpWebRequest
    Dim objHttpWebResp As HttpWebResponse

    dtBegin = Now()
    RespText = Nothing
    ' This stays in place after a successful call, so read it only when LastExecuteStatus is
    ' False.
    c_sLastExecuteErrMsg = L10N(ERRNUM_XMLCLIENT_ERRMSG_UNKNOWN_XML_CLIENT_ERROR)
    Try

      'Get the request data. This is done now, because we need to see how many bytes it is prior to specifying it in the HttpWebRequest object

      Assert(XmlClientSwitches.KEEP_ALIVE_ALWAYS_ENABLED <> 0)
      bytaReqData = System.Text.Encoding.Unicode.GetBytes(ReqText)

      'Create the XML processor URI and initialize the object

      objXmlProcUri = New UriBuilder(C_XMLSERVER_URI_SCHEME, c_sHostNameOrIPAdrs, c_iPortNumber, XMLSERVER_URI_PATH)
      ' This is set before any network call, so Uri shows the attempted address even when the call
      ' fails.
      c_sUri = objXmlProcUri.Uri.ToString

      'Create the HttpWebRequest object, set a few properties, and then initialize the various processor HTTP headers
      objHttpWebReq = DirectCast(System.Net.HttpWebRequest.Create(objXmlProcUri.Uri), System.Net.HttpWebRequest)
      objHttpWebReq.ProtocolVersion = HttpVersion.Version10  'Important because otherwise, when issuing requests to the XmlProxy, the ASP lower cases a lot of the headers
      With objHttpWebReq
        .Method = WebRequestMethods.Http.Post
        .ContentType = CONTENT_TYPE_XMLSERVER_REQUEST_MSGS
        If c_iKeepAliveTimeout > 0 Then
          .KeepAlive = True
          ' The value is in seconds, so 15 sends "Keep-Alive: timeout=15". Zero or less turns
          ' keep-alive off.
          .Headers.Add(HttpRequestHeader.KeepAlive, String.Format("timeout={0}", c_iKeepAliveTimeout))  'its 'KeepAlive: timeout=n' in seconds
        Else
          .KeepAlive = False
        End If
      End With

      'Get the request stream and write the data to it
      With objHttpWebReq
        ' ContentLength must be set before GetRequestStream and is the encoded byte count, not
        ' ReqText.Length.
        .ContentLength = bytaReqData.Length
        .Timeout = Timeout
        strmReq = .GetRequestStream
      End With

      strmReq.Write(bytaReqData, 0, bytaReqData.Length)
      strmReq.Close()

      'Try getting the server connect and read from it
      objHttpWebResp = Nothing
      Try
        objHttpWebReq.Timeout = Timeout
        ' GetResponse throws WebException for non-success HTTP statuses. Those replies are stored
        ' as the error message but not logged, and their bodies are never read.
        objHttpWebResp = DirectCast(objHttpWebReq.GetResponse, HttpWebResponse)
      Catch wexc As WebException
        c_sLastExecuteErrMsg = ExceptionToString(wexc)
        objHttpWebResp = Nothing
      Catch exc As Exception
        c_sLastExecuteErrMsg = ExceptionToString(exc)
        objHttpWebResp = Nothing
        AppLogger.LogMsg(LEVEL_ERR, "XmlClient.ExecuteTransaction exception: {0}", ExceptionToString(exc))
      End Try

      'check that the web response was a valid object, then get a stream to read the response from
      If Not (objHttpWebResp Is Nothing) Then
        strmResp = objHttpWebResp.GetResponseStream
        strmRdr = New StreamReader(strmResp, XmlClientSwitches.AUTO_DETECT_RESPONSE_ENCODING_TRUE <> 0)
        RespText = strmRdr.ReadToEnd()
        strmRdr.Close()
        strmResp.Close()
        objHttpWebResp.Close()
      End If
    Catch wexc As WebException
      c_sLastExecuteErrMsg = ExceptionToString(wexc)
      AppLogger.LogMsg(LEVEL_ERR, "XmlClient.ExecuteTransaction exception generated: {0}", ExceptionToString(wexc))
    Catch exc As Exception
      c_sLastExecuteErrMsg = ExceptionToString(exc)
      AppLogger.LogMsg(LEVEL_ERR, "XmlClient.ExecuteTransaction exception: {0}", ExceptionToString(exc))
    End Try
    ' Success means only that a body was read. An empty reply ("") still counts as True. Any
    ' exception leaves RespText as Nothing, so the result is False.
    c_bLastExecuteStatus = (RespText Is Nothing) = False
    ' Measured with the wall clock, so this includes failed attempts and any clock adjustment.
    c_tsLastExecuteElapsedTimespan = Now().Subtract(dtBegin)
    Return c_bLastExecuteStatus
  End Function

End Class

End Namespace
