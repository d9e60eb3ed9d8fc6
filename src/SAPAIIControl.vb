Imports System.Xml
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Threading
Imports RenleTro.RFID.EPCglobal
Imports Holders

''' <summary>
''' Singleton reached through GetInstance that builds PML observation documents, posts them over
''' HTTP to the host and port in Settings, and runs a background HttpListener that receives reply
''' documents. Posts raise ObservationSentToSAP on the caller's thread. Replies raise
''' ReplyReceivedFromSAP on the listener thread, so handlers that touch UI must marshal.
''' </summary>
Public Class SAPAIIControl
   ''' <summary>
   ''' Snapshot of one outgoing post, filled by the Send methods and handed to ObservationSentToSAP;
   ''' StatusCode holds the HTTP status returned, or 500 when no response was obtained at all.
   ''' </summary>
   Public Class SAPPostInfo
      Public SensorId As String
      Public ReaderId As String
      Public ObsId As String
      Public TimeStamp As DateTime
      Public Data As String
      Public StatusCode As Integer
   End Class

   ''' <summary>
   ''' One received reply: SensorId, TimeStamp and Data are set by the listener thread, the rest by
   ''' ParseReplyData, and any field whose element is missing stays Nothing (or 0 for MessageNum).
   ''' </summary>
   Public Class SAPReplyInfo
      Public SensorId As String
      Public ReaderId As String
      Public Id As String
      Public TimeStamp As DateTime
      Public Data As String
      Public Message As String
      Public MessageId As String
      Public MessageNum As Integer
      Public ExtCmd As String

      Public Overrides Function ToString() As String
         ' Fields are separated by vbCr alone, so whether this shows as separate lines depends on
         ' the control displaying it.
         Return "Id: " & Id & vbCr & "MessageNum: " & CStr(MessageNum) & vbCr & "Message: " & Message & vbCr & "ExtCmd: " & ExtCmd & vbCr
      End Function
   End Class

   Public Delegate Sub ObservationSentToSAPDelegate(ByVal PostInfo As SAPPostInfo)
   Public Delegate Sub ReplyReceivedFromSAPDelegate(ByVal ReplyInfo As SAPReplyInfo)

   ''' <summary>
   ''' Raised for every document that was built and posted, whatever the HTTP outcome; subscribers
   ''' tell success from failure through StatusCode.
   ''' </summary>
   Public Event ObservationSentToSAP As ObservationSentToSAPDelegate
   Public Event ReplyReceivedFromSAP As ReplyReceivedFromSAPDelegate

   Public Const PMLIdPrefix As String = "YUS01"
   ''' <summary>
   ''' Escaped \T gives a literal T between date and time, fff adds milliseconds and zzz adds a
   ''' colon offset such as +02:00.
   ''' </summary>
   Public Const XMLDateTimeFormat As String = "yyyy-MM-dd\THH:mm:ss.fffzzz"

   Private Const SAPAII_LISTING_PORT As Integer = 8001

   ''' <summary>
   ''' Created eagerly when the class is first used; the Protected constructor keeps outside code
   ''' going through GetInstance.
   ''' </summary>
   Private Shared mSAPAIICtrl As New SAPAIIControl

   ''' <summary>
   ''' Written into the sid attribute of every observation and copied into each post and reply info;
   ''' changed through PMLSensorId.
   ''' </summary>
   Private mPMLSensorId As String = "YUS01"
   ''' <summary>
   ''' ObsIds of posts made so far, shared between callers of the Send methods and the listener
   ''' thread and always locked on the queue object itself.
   ''' </summary>
   Private mSAPPostObsIdQueue As New Queue(Of String)

   ''' <summary>
   ''' Serializes StartAIIListener and StopAIIListener; mListenerIsRunning is cleared by the
   ''' listener thread itself, outside this lock, once its loop ends.
   ''' </summary>
   Private mLockObj As Object = New Object
   Private mListenerThread As Thread = Nothing
   Private mHTTPListener As HttpListener = Nothing
   Private mListenerIsRunning As Boolean = False
   ''' <summary>
   ''' Checked once per loop pass; because GetContext blocks, setting it alone does not wake the
   ''' loop, which is why StopAIIListener also aborts the listener.
   ''' </summary>
   Private mListenerStopRequested As Boolean = False

   Protected Sub New()
   End Sub


   '*********************************************************************************************
   ' Public Properties
   '*********************************************************************************************

   Public Property PMLSensorId() As String
      Get
         Return mPMLSensorId
      End Get
      Set(value As String)
         mPMLSensorId = value
      End Set
   End Property

   '*********************************************************************************************
   ' Public Functions
   '*********************************************************************************************

   Public Shared Function GetInstance() As SAPAIIControl
      Return mSAPAIICtrl
   End Function


   ''' <summary>
   ''' Does nothing while a listener is running. The HttpListener itself is created inside the new
   ''' thread, not here, and the running flag is set as soon as the thread starts.
   ''' </summary>
   Public Sub StartAIIListener()
      SyncLock (mLockObj)
         If mListenerIsRunning Then Return
         mListenerStopRequested = False
         mListenerThread = New Thread(AddressOf mListenerThread_Method)
         mListenerThread.Name = "YUS01"
         mListenerThread.Start()
         mListenerIsRunning = True
      End SyncLock
   End Sub


   ''' <summary>
   ''' Sets the stop flag, then Abort makes the pending GetContext throw an HttpListenerException
   ''' that the loop swallows before it sees the flag and exits. mListenerIsRunning turns False only
   ''' when that thread finishes, so a StartAIIListener call made right after may return without
   ''' starting.
   ''' </summary>
   Public Sub StopAIIListener()
      SyncLock (mLockObj)
         If Not mListenerIsRunning Then Return
         mListenerStopRequested = True
         mHTTPListener.Abort()
      End SyncLock
   End Sub


   ''' <summary>
   ''' Wraps the single value in a one-element list; since the count is 1, the document gets a bare
   ''' aii element with no aiis wrapper.
   ''' </summary>
   Public Function SendTagToSAP(ByVal PMLCommand As String, ByVal PMLReaderId As String, ByVal ObsId As String,
                                ByVal SGTIN96HexValue As String) As Boolean
      Dim hexValues As List(Of String) = New List(Of String)

      hexValues.Add(SGTIN96HexValue)
      Return SendTagsToSAP(PMLCommand, PMLReaderId, ObsId, hexValues)
   End Function

   ''' <summary>
   ''' Returns False without posting or raising any event when the list is Nothing or empty;
   ''' otherwise returns True only for an HTTP 200 reply.
   ''' </summary>
   Public Function SendTagsToSAP(ByVal PMLCommand As String, ByVal PMLReaderId As String, ByVal ObsId As String,
                                 ByVal SGTIN96HexList As List(Of String)) As Boolean
      Dim Success As Boolean = False
      Dim TimeStamp As DateTime
      Dim PMLData As String
      Dim PostInfo As SAPPostInfo
      Dim PostURI As String

      If SGTIN96HexList IsNot Nothing Then
         If (SGTIN96HexList.Count > 0) Then
            TimeStamp = Date.Now
            PMLData = BuildPMLObservation(ObsId, TimeStamp, PMLCommand, PMLReaderId, SGTIN96HexList)
            If PMLData IsNot Nothing Then
               PostInfo = New SAPPostInfo
               PostInfo.SensorId = PMLSensorId
               PostInfo.ReaderId = PMLReaderId
               PostInfo.ObsId = ObsId
               PostInfo.TimeStamp = TimeStamp
               PostInfo.Data = PMLData
               PostURI = String.Concat("http://", Settings.SAPAIIServer, ":", CStr(Settings.SAPAIIPort), "/")
               PostInfo.StatusCode = SendHTTPPostToSAP(PostURI, PostInfo.Data)
               Success = (PostInfo.StatusCode = HttpStatusCode.OK)
               ' Called even for non-200 statuses, so the ObsId is queued and the event fires for
               ' failed posts too.
               OnSAPPost(PostInfo)
            End If
         End If
      End If

      Return Success
   End Function

   ''' <summary>
   ''' Single-item form: SGTIN96Value must not be Nothing because GetHexString is called on it
   ''' directly. A missing SSCC becomes an empty string so all three lists stay at count 1, which
   ''' the list overload requires.
   ''' </summary>
   Public Function SendLoadToSAP(ByVal PMLCommand As String, ByVal PMLReaderId As String,
                                 ByVal ObsId As String, ByVal DocumentNum As String,
                                 ByVal SGTIN96Value As SGTIN96, ByVal SSCC96Value As SSCC96, ByVal TrackingNumber As String) _
         As Boolean
      Dim TagList As New List(Of String)
      Dim SSCCList As New List(Of String)
      Dim TrkNumList As New List(Of String)

      TagList.Add(SGTIN96Value.GetHexString)
      If SSCC96Value IsNot Nothing Then
         SSCCList.Add(SSCC96Value.GetHexString())
      Else
         SSCCList.Add("")
      End If
      ' A Nothing tracking number is kept as is; the builder then writes the SSCC as an aii
      ' element instead of an upd with a label.
      TrkNumList.Add(TrackingNumber)


      Return SendLoadToSAP(PMLCommand, PMLReaderId, ObsId, DocumentNum, TagList, SSCCList, TrkNumList)
   End Function

   ''' <summary>
   ''' The three lists are parallel: index i of each describes the same item. Any Nothing list, an
   ''' empty SGTIN list or unequal counts returns False with no post and no event.
   ''' </summary>
   Public Function SendLoadToSAP(ByVal PMLCommand As String, ByVal PMLReaderId As String,
                                 ByVal ObsId As String, ByVal DocumentNum As String,
                                 ByVal SGTIN96HexList As List(Of String),
                                 ByVal SSCC96HexList As List(Of String), ByVal TrackingNumberList As List(Of String)) _
         As Boolean
      Dim Success As Boolean = False
      Dim TimeStamp As DateTime
      Dim PMLData As String
      Dim PostInfo As SAPPostInfo
      Dim PostURI As String

      If SGTIN96HexList IsNot Nothing Then
         If (SSCC96HexList IsNot Nothing) AndAlso (TrackingNumberList IsNot Nothing) Then
            If (SGTIN96HexList.Count > 0) Then
               If SSCC96HexList.Count = SGTIN96HexList.Count Then
                  If TrackingNumberList.Count = SGTIN96HexList.Count Then
                     TimeStamp = Date.Now
                     PMLData = BuildPMLObservation(ObsId, TimeStamp, PMLCommand, PMLReaderId, DocumentNum, SGTIN96HexList,
                                                   SSCC96HexList, TrackingNumberList)
                     If PMLData IsNot Nothing Then
                        PostInfo = New SAPPostInfo
                        PostInfo.SensorId = PMLSensorId
                        PostInfo.ReaderId = PMLReaderId
                        PostInfo.ObsId = ObsId
                        PostInfo.TimeStamp = TimeStamp
                        PostInfo.Data = PMLData
                        PostURI = String.Concat("http://", Settings.SAPAIIServer, ":", CStr(Settings.SAPAIIPort), "/")
                        PostInfo.StatusCode = SendHTTPPostToSAP(PostURI, PostInfo.Data)
                        Success = (PostInfo.StatusCode = HttpStatusCode.OK)
                        OnSAPPost(PostInfo)
                     End If
                  End If
               End If
            End If
         End If
      End If

      Return Success
   End Function

   ''' <summary>
   ''' Has no list checks, and the header-only builder never returns Nothing, so this always posts
   ''' and always raises ObservationSentToSAP.
   ''' </summary>
   Public Function SendForceCompleteToSAP(ByVal PMLReaderId As String, ByVal ObsId As String, ByVal DocumentNum As String) As Boolean
      Dim Success As Boolean = False
      Dim TimeStamp As DateTime = Date.Now
      Dim PMLData As String = BuildPMLObservation(ObsId, TimeStamp, SAPOrderCmds.FORCECOMPLETE, PMLReaderId, DocumentNum)
      Dim PostInfo As SAPPostInfo
      Dim PostURI As String
      If PMLData IsNot Nothing Then
         PostInfo = New SAPPostInfo
         PostInfo.SensorId = PMLSensorId
         PostInfo.ReaderId = PMLReaderId
         PostInfo.ObsId = ObsId
         PostInfo.TimeStamp = TimeStamp
         PostInfo.Data = PMLData
         PostURI = String.Concat("http://", Settings.SAPAIIServer, ":", CStr(Settings.SAPAIIPort), "/")
         PostInfo.StatusCode = SendHTTPPostToSAP(PostURI, PostInfo.Data)
         Success = (PostInfo.StatusCode = HttpStatusCode.OK)
         OnSAPPost(PostInfo)
      End If
      Return Success
   End Function

   '*********************************************************************************************
   ' Private Functions
   '*********************************************************************************************

   Private Function BuildPMLObservation(ByVal ObsId As String, ByVal TimeStamp As DateTime, ByVal PMLCommand As String,
                                        ByVal PMLReaderId As String, ByVal SGTIN96HexList As List(Of String)) As String
      ' Values are concatenated without XML escaping, so callers must pass text free of <, & and
      ' quotes. Returns Nothing for an empty list. For tags A and B the body is <aiis count="2"
      ' ><aii rid="A"/><aii rid="B"/></aiis>; for only A it is just <aii rid="A"/>.
      Dim Observation As String = Nothing
      Dim SGTIN96Hex As String


      If SGTIN96HexList.Count > 0 Then
         Observation = "<pml>"
         Observation = String.Concat(Observation, "<observations xmlns=""urn:epcglobal:pml:xsd:1"">")
         Observation = String.Concat(Observation, String.Format("<observation sid=""{0}"">", mPMLSensorId))
         Observation = String.Concat(Observation, "<id")
         Observation = String.Concat(Observation, String.Format(" rid=""{0}""", ObsId))
         Observation = String.Concat(Observation, String.Format(" timestamp=""{0}""/>", TimeStamp.ToString(XMLDateTimeFormat)))
         Observation = String.Concat(Observation, String.Format("<command>{0}</command>", PMLCommand))

         If SGTIN96HexList.Count > 1 Then
            Observation = String.Concat(Observation, String.Format("<aiis count=""{0}"" >", SGTIN96HexList.Count.ToString()))
         End If

         For Each SGTIN96Hex In SGTIN96HexList
            Observation = String.Concat(Observation, String.Format("<aii rid=""{0}""/>", SGTIN96Hex))
         Next
         If SGTIN96HexList.Count > 1 Then Observation = String.Concat(Observation, "</aiis>")

         ' In this variant the reader id goes in a separate readers section after the closing
         ' observations tag.
         Observation = String.Concat(Observation, String.Format("</observation></observations><readers xmlns=""urn:epcglobal:pml:xsd:1""><reader rid=""{0}""/></readers>", PMLReaderId))
         Observation = String.Concat(Observation, "</pml>")
      End If

      Return Observation
   End Function

   Private Function BuildPMLObservation(ByVal ObsId As String, ByVal TimeStamp As DateTime, ByVal PMLCommand As String,
                                        ByVal PMLReaderId As String, ByVal DocumentNum As String,
                                        ByVal SGTIN96HexList As List(Of String),
                                        ByVal SSCC96HexList As List(Of String),
                                        ByVal TrackingNumberList As List(Of String)) As String
      ' Requires equal SGTIN and SSCC counts, else returns Nothing. TrackingNumberList is indexed
      ' with no count check of its own and relies on the caller having checked it.
      Dim Observation As String = Nothing
      Dim Index As Integer

      If SGTIN96HexList.Count > 0 Then
         If SSCC96HexList.Count = SGTIN96HexList.Count Then
            Observation = "<pml>"
            Observation = String.Concat(Observation, "<observations xmlns=""urn:epcglobal:pml:xsd:1"">")
            Observation = String.Concat(Observation, String.Format("<observation sid=""{0}"">", mPMLSensorId))
            Observation = String.Concat(Observation, "<id")
            Observation = String.Concat(Observation, String.Format(" rid=""{0}""", ObsId))
            Observation = String.Concat(Observation, String.Format(" timestamp=""{0}""/>", TimeStamp.ToString(XMLDateTimeFormat)))
            Observation = String.Concat(Observation, String.Format("<command>{0}</command>", PMLCommand))

            ' Written even for a single item, unlike the tag-only builder; count is the number of
            ' SGTINs, although each item adds two child elements.
            Observation = String.Concat(Observation, String.Format("<aiis count=""{0}"" >", SGTIN96HexList.Count.ToString()))
            For Index = 0 To SGTIN96HexList.Count - 1
               Observation = String.Concat(Observation, String.Format("<aii rid=""{0}""/>", SGTIN96HexList(Index)))
               ' Each item yields its SGTIN as aii, then its SSCC: item (S1, C1, T1) gives <aii
               ' rid="S1"/><upd rid="C1" label="T1"/>, while a Nothing tracking number gives <aii
               ' rid="S1"/><aii rid="C1"/>. An empty SSCC from the single-item overload gives
               ' rid="".
               If TrackingNumberList(Index) IsNot Nothing Then
                  Observation = String.Concat(Observation, String.Format("<upd rid=""{0}"" label=""{1}""/>", SSCC96HexList(Index),
                                                                         TrackingNumberList(Index)))
               Else
                  Observation = String.Concat(Observation, String.Format("<aii rid=""{0}""/>", SSCC96HexList(Index),
                                                                         TrackingNumberList(Index)))
               End If
            Next
            Observation = String.Concat(Observation, "</aiis>")
            ' The closing upd carries DocumentNum as rid and the reader id as label; this variant
            ' writes no readers section.
            Observation = String.Concat(Observation, String.Format("<upd rid=""{0}"" label=""{1}""/></observation></observations>", DocumentNum, PMLReaderId))
            Observation = String.Concat(Observation, "</pml>")
         End If
      End If

      Return Observation
   End Function

   Private Function BuildPMLObservation(ByVal ObsId As String, ByVal TimeStamp As DateTime, ByVal PMLCommand As String,
                                        ByVal PMLReaderId As String, ByVal DocumentNum As String) As String
      ' Header-only document for order-level commands: no aii elements, the same closing upd as
      ' the load variant, and never Nothing.
      Dim Observation As String = Nothing

      Observation = "<pml>"
      Observation = String.Concat(Observation, "<observations xmlns=""urn:epcglobal:pml:xsd:1"">")
      Observation = String.Concat(Observation, String.Format("<observation sid=""{0}"">", mPMLSensorId))
      Observation = String.Concat(Observation, "<id")
      Observation = String.Concat(Observation, String.Format(" rid=""{0}""", ObsId))
      Observation = String.Concat(Observation, String.Format(" timestamp=""{0}""/>", TimeStamp.ToString(XMLDateTimeFormat)))
      Observation = String.Concat(Observation, String.Format("<command>{0}</command>", PMLCommand))
      Observation = String.Concat(Observation, String.Format("<upd rid=""{0}"" label=""{1}""/></observation></observations>", DocumentNum, PMLReaderId))
      Observation = String.Concat(Observation, "</pml>")

      Return Observation
   End Function

   Private Function SendHTTPPostToSAP(ByVal URIString As String, ByVal PostData As String) As Integer
      ' 500 is the fallback when no response object is obtained (timeout, refused connection, any
      ' other exception), so callers see a local failure and a real server 500 the same way.
      Dim StatusCode As Integer = HttpStatusCode.InternalServerError
      Dim ByteData() As Byte
      Dim ReqObj As HttpWebRequest
      Dim RespObj As HttpWebResponse = Nothing
      Dim RemoteStream As Stream
      Dim ReadStream As Stream
      Dim ReadStreamReader As StreamReader
      Dim WebEx As WebException
      Dim Ex As Exception

      Try
         ReqObj = DirectCast(WebRequest.Create(URIString), HttpWebRequest)
         ByteData = Encoding.UTF8.GetBytes(PostData)
         ReqObj.KeepAlive = True
         ReqObj.Method = "POST"
         ReqObj.ContentType = "application/x-www-form-urlencoded"
         ReqObj.Accept = "text/xml"
         ReqObj.ContentLength = ByteData.Length

         Try
            ' 5000 ms applies to both GetRequestStream and GetResponse.
            ReqObj.Timeout = 5000
            RemoteStream = ReqObj.GetRequestStream()
            WriteLogEntry("Send1 to SAP: " & Date.Now.ToString())
            RemoteStream.Write(ByteData, 0, ByteData.Length)
            RemoteStream.Close()
            RespObj = DirectCast(ReqObj.GetResponse(), HttpWebResponse)
         Catch WebEx
            ' A WebException that carries a response (e.g. the server answered 404) still yields
            ' that real status code; one without a response, such as a timeout, leaves RespObj
            ' Nothing and the 500 fallback stands.
            RespObj = TryCast(WebEx.Response, HttpWebResponse)
            WriteLogEntry("Send to SAP WEB Exception: " & WebEx.Message)
         Catch Ex
            WriteLogEntry("Send to SAP Exception: " & Ex.Message)
         End Try

         If RespObj IsNot Nothing Then
            WriteLogEntry("Send to SAP Status Code: " & RespObj.StatusCode.ToString())
            StatusCode = CInt(RespObj.StatusCode)
            ReadStream = RespObj.GetResponseStream()

            ' The reply body is not read; the reader, stream and response are closed so the
            ' kept-alive connection is released back to the pool for later posts.
            ReadStreamReader = New StreamReader(ReadStream, True)
            ReadStreamReader.Close()
            ReadStream.Close()
            RespObj.Close()
         End If
      Catch WebEx
         WriteLogEntry("Send to SAP Exception: " & WebEx.Message)
      Catch Ex
         WriteLogEntry("Send to SAP Exception: " & Ex.Message)
      End Try

      Return StatusCode
   End Function


   ''' <summary>
   ''' Serves one request at a time: GetContext blocks until a reply arrives, ReceiveHTTPReply reads
   ''' it and answers the sender, then the body is parsed and the event raised before the next
   ''' request is accepted.
   ''' </summary>
   Private Sub mListenerThread_Method()
      Dim PMLData As String
      Dim ReplyInfo As SAPReplyInfo

      Try
         mHTTPListener = New HttpListener
         mHTTPListener.Prefixes.Add(String.Format("http://*:{0}/", SAPAII_LISTING_PORT))
         mHTTPListener.Start()

         While Not mListenerStopRequested
            Try
               ' HttpListenerException is swallowed without logging because Abort in
               ' StopAIIListener triggers it; other errors are logged and the loop keeps serving.
               PMLData = ReceiveHTTPReply(mHTTPListener.GetContext())
               If PMLData IsNot Nothing Then
                  ReplyInfo = New SAPReplyInfo
                  ReplyInfo.SensorId = PMLSensorId
                  ReplyInfo.TimeStamp = Date.Now
                  ReplyInfo.Data = PMLData
                  WriteLogEntry(String.Concat("SAP AII Reply: ", ReplyInfo.TimeStamp.ToString(), ":", ReplyInfo.SensorId, ":",
                                              ReplyInfo.Data))
                  ParseReplyData(ReplyInfo)
                  OnSAPReply(ReplyInfo)
               End If
            Catch HTTPEx As HttpListenerException
            Catch Ex As Exception
               WriteLogEntry("SAP AII Listener Exception: " & Ex.Message)
            End Try
         End While

         mHTTPListener.Stop()
         mHTTPListener = Nothing
      Catch Ex As Exception
         WriteLogEntry("SAP AII Listener Exception: " & Ex.Message)
      End Try

      ' Reached on both normal exit and startup failure such as the port being in use, so
      ' StartAIIListener can try again.
      mListenerIsRunning = False
   End Sub

   ''' <summary>
   ''' Reads the body in the request's declared encoding, then answers with a fixed small body
   ''' before returning, so the sender is acknowledged before any parsing or event. An empty body
   ''' returns an empty string, not Nothing, and is still processed. A read failure returns Nothing.
   ''' </summary>
   Private Function ReceiveHTTPReply(ByVal Context As HttpListenerContext) As String
      Dim HTTPData As String = Nothing
      Dim Request As HttpListenerRequest
      Dim ReadStream As Stream
      Dim ReadStreamReader As StreamReader

      Try
         Request = Context.Request

         ReadStream = Request.InputStream
         ReadStreamReader = New StreamReader(ReadStream, Request.ContentEncoding)
         HTTPData = ReadStreamReader.ReadToEnd()
         ReadStream.Close()
         ReadStreamReader.Close()

         Try
            Dim ResponseBytes() As Byte
            Dim ResponseStream As Stream
            Dim Response As HttpListenerResponse

            Response = Context.Response
            ' Fixed acknowledgement body sent whatever the request contained; a failure while
            ' writing it is logged but the body already read is still returned.
            ResponseBytes = Encoding.UTF8.GetBytes("<html><body></body></html>")
            Response.SendChunked = False
            Response.ContentType = "text/xml"
            Response.ContentLength64 = ResponseBytes.Length

            ResponseStream = Response.OutputStream
            ResponseStream.Write(ResponseBytes, 0, ResponseBytes.Length)
            ResponseStream.Flush()
            ResponseStream.Close()
            Response.Close()
         Catch Ex As Exception
            WriteLogEntry("SAP AII Receive HTTP Exception: " & Ex.Message)
         End Try
      Catch Ex As Exception
         WriteLogEntry("SAP AII Receive HTTP Exception: " & Ex.Message)
      End Try

      Return HTTPData
   End Function

   Private Sub ParseReplyData(ByVal ReplyInfo As SAPReplyInfo)
      Dim XMLDoc As XmlDocument
      Dim PtrListNode As XmlNodeList
      Dim PtrNode As XmlNode

      If ReplyInfo.Data IsNot Nothing Then
         Try
            XMLDoc = New XmlDocument
            ' With no resolver, DTDs and external entities in the reply are not fetched while
            ' loading.
            XMLDoc.XmlResolver = Nothing
            XMLDoc.LoadXml(ReplyInfo.Data)
            Dim Ns As New XmlNamespaceManager(XMLDoc.NameTable)
            ' The prefix is bound to the root element's own namespace URI, so the queries follow
            ' whatever namespace the reply declares. Each later field sits in its own Try, so a
            ' missing element leaves only that field unset.
            Ns.AddNamespace("directmessage", XMLDoc.DocumentElement.NamespaceURI)
            Try
               ReplyInfo.Id = XMLDoc.SelectSingleNode("/directmessage:message/directmessage:header", Ns).Attributes("id").Value
            Catch Exp As Exception
               WriteLogEntry("Parse SAP AII Reply Failure: " & Exp.Message)
            End Try
            PtrListNode = XMLDoc.SelectNodes("/directmessage:message/directmessage:extParameters/directmessage:p", Ns)
            Try
               For Each PtrNode In PtrListNode
                  ' Keys match exactly and case-sensitively, and unknown keys are ignored; a p
                  ' element without a key attribute throws and skips the remaining parameters.
                  Select Case PtrNode.Attributes("key").Value
                     Case "message" : ReplyInfo.Message = PtrNode.InnerText
                     Case "messageid" : ReplyInfo.MessageId = PtrNode.InnerText
                     ' Val reads the leading numeric part: "12abc" gives 12 and "abc" gives 0.
                     Case "messagenum" : ReplyInfo.MessageNum = CInt(Val(PtrNode.InnerText))
                  End Select
               Next
            Catch Exp As Exception
               WriteLogEntry("Parse SAP AII Reply Failure: " & Exp.Message)
            End Try
            Try
               ' rid attribute of the process element becomes ReaderId, and its inner text becomes
               ' ExtCmd below.
               ReplyInfo.ReaderId = XMLDoc.SelectSingleNode("/directmessage:message/directmessage:process", Ns).Attributes("rid").Value
            Catch Exp As Exception
               WriteLogEntry("Parse SAP AII Reply Failure: " & Exp.Message)
            End Try
            Try
               ReplyInfo.ExtCmd = XMLDoc.SelectSingleNode("/directmessage:message/directmessage:process", Ns).InnerText
            Catch Exp As Exception
               WriteLogEntry("Parse SAP AII Reply Failure: " & Exp.Message)
            End Try
         Catch Exp As Exception
            WriteLogEntry("Parse SAP AII Reply Failure: " & Exp.Message)
         End Try
      End If
   End Sub

   Private Sub OnSAPPost(ByVal PostInfo As SAPPostInfo)
      SyncLock (mSAPPostObsIdQueue)
         ' Enqueued before the event is raised, so handlers already see this ObsId as pending.
         mSAPPostObsIdQueue.Enqueue(PostInfo.ObsId)
      End SyncLock

      RaiseEvent ObservationSentToSAP(PostInfo)
   End Sub

   Private Sub OnSAPReply(ByVal ReplyInfo As SAPReplyInfo)
      Dim ObsId As String

      SyncLock (mSAPPostObsIdQueue)
         ' One reply empties the whole queue under the lock, clearing every pending ObsId whatever
         ' the reply contains.
         While mSAPPostObsIdQueue.Count > 0
            ObsId = mSAPPostObsIdQueue.Dequeue()
         End While
      End SyncLock

      RaiseEvent ReplyReceivedFromSAP(ReplyInfo)
   End Sub
End Class
