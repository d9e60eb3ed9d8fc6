' Replays a timed list of shipping events as a simulation, held in one shared instance. The events
' come from a tab-separated log through LoadEvents, or GenerateEvents builds them from an order
' list. Initialize sets up the state and enables the manager, and StartSim records the start clock
' and creates a new observation-ID queue. After that, callers poll GetNextEvent, which returns
' each event once the scaled elapsed time passes that event's offset from the first event. Each
' SendSAPReply event takes its Id from the queue that PushObsId fills, so one ID must be queued
' before each such event is fetched.
Imports RenleTro.RFID.EPCglobal

Public Class SimulationManager

#Region "Member Fields"
  ''' <summary>
  ''' The instance is created when the type loads, and the constructor is Protected, so GetInstance
  ''' always hands out this one object.
  ''' </summary>
  Protected Shared mSimMgr As New SimulationManager
  Protected mIsEnabled As Boolean = False
  Protected mIsRunning As Boolean = False
  Protected mLineNum As Integer
  Protected mShippingCount As Integer
  Protected mTimeMultiplier As Double
  Protected mAddEventTimestamp As Date
  ''' <summary>
  ''' Events are kept in replay order, and GetNextEvent reads them by position through
  ''' mNextEventIndex.
  ''' </summary>
  Protected mEventList As New List(Of SimEventInfo)
  Protected mNextEventIndex As Integer
  ''' <summary>
  ''' Offset in seconds of the next event from the first event's timestamp, compared against the
  ''' scaled elapsed time.
  ''' </summary>
  Protected mNextEventDeltaInSeconds As Double
  Protected mStartTime As Date
  ''' <summary>
  ''' Created only in StartSim, so each start discards any IDs pushed before it.
  ''' </summary>
  Protected mObsIdQueue As Queue(Of String)
#End Region

#Region "Data Structures"
  <System.Diagnostics.DebuggerDisplay("{ToString(),nq}")> _
  Public Class SimEventInfo

#Region "Member Fields"
    Public Timestamp As Date
    Public State As ShippingManager.RunStates
    Public Ev As ShippingManager.ShipEvent
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(ByVal Timestamp As Date, ByVal State As ShippingManager.RunStates, ByVal Ev As ShippingManager.ShipEvent)
      Me.Timestamp = Timestamp
      Me.State = State
      Me.Ev = Ev
    End Sub
#End Region

    Public Overrides Function ToString() As String
      ' The "u" format gives a sortable universal timestamp ending in Z, followed by the run state
      ' and the event text.
      Return String.Format("<{0}> <{1}> {2}", Me.Timestamp.ToString("u"), Me.State, Me.Ev)
    End Function
  End Class
#End Region

#Region "Methods"

#Region "Public Methods"
  Public Shared Function GetInstance() As SimulationManager
    Return mSimMgr
  End Function

  ''' <summary>
  ''' Gets a flag indicating whether the simulation functionality is to be enabled.
  ''' </summary>
  Public ReadOnly Property IsEnabled() As Boolean
    Get
      Return mIsEnabled
    End Get
  End Property

  ''' <summary>
  ''' Gets a flag indicating whether the simulation is ready to run.
  ''' </summary>
  Public ReadOnly Property IsReadyToRun() As Boolean
    Get
      ' False only when the manager is enabled but not yet started; a disabled or running manager
      ' reports True.
      If Not Me.IsEnabled OrElse Me.IsRunning Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  ''' <summary>
  ''' Gets a flag indicating whether the simulation manager is running.
  ''' </summary>
  Public ReadOnly Property IsRunning() As Boolean
    Get
      Return mIsRunning
    End Get
  End Property

  Public ReadOnly Property LineNum() As Integer
    Get
      Return mLineNum
    End Get
  End Property

  ''' <summary>
  ''' Gets a flag indicating whether or not the next simulation event is ready.
  ''' </summary>
  Public ReadOnly Property NextEventIsReady() As Boolean
    Get
      If Not (Me.IsEnabled And Me.IsRunning) Then
        Return False
      ElseIf mNextEventIndex >= mEventList.Count Then
        Return False
      Else
        ' Ready when the scaled elapsed time strictly exceeds the offset. For example, with a
        ' multiplier of 2 and 3 real seconds elapsed, the scaled time is 6, so an event at offset
        ' 5 is ready and one at offset 6 is not.
        Return (mNextEventDeltaInSeconds < (Now - mStartTime).TotalSeconds * mTimeMultiplier)
      End If
    End Get
  End Property

  Public Property TimeMultiplier() As Double
    Get
      Return mTimeMultiplier
    End Get
    Set(ByVal Val As Double)
      mTimeMultiplier = Val
    End Set
  End Property
#End Region

#Region "Protected Methods"
  Protected Sub New()
    ' Nothing needed
  End Sub
#End Region

#Region "Public Methods"
  Public Sub Initialize(ByVal FirstSSCC96SerialReference As Integer, ByVal TimeMultiplier As Double)
    ' The manager is disabled while its fields are reset, so NextEventIsReady stays False during
    ' the reset.
    mIsEnabled = False
    StopSim()
    ' Integer division picks out the digit in the ten-millions place. For serial 31234567,
    ' 31234567 \ 10000000 = 3 and 3 Mod 10 = 3.
    mLineNum = (FirstSSCC96SerialReference \ 10000000) Mod 10
    ' Keeps the lower seven digits minus one: 1234567 becomes 1234566, so the next count is the
    ' first serial.
    mShippingCount = (FirstSSCC96SerialReference Mod 10000000) - 1
    mTimeMultiplier = TimeMultiplier
    mEventList = New List(Of SimEventInfo)
    mNextEventIndex = 0
    mNextEventDeltaInSeconds = 0.0
    ' The default Date is a placeholder; StartSim sets the real start time.
    mStartTime = New Date
    mIsEnabled = True
  End Sub

  Public Sub LoadEvents(ByVal Path As String)
    Dim sr As System.IO.StreamReader = System.IO.File.OpenText(Path)
    If sr Is Nothing Then Exit Sub

    mEventList.Clear()
    ' The file is closed even when a malformed line throws.
    Try
      While Not sr.EndOfStream
        Dim tokens As String()
        Dim ln As String = sr.ReadLine()
        ' Tab-separated fields: kind, timestamp, run state, event type, then optional data. Lines
        ' whose first field matches neither kind are skipped.
        tokens = ln.Split(New Char() {CChar(vbTab)})
        If String.Equals(tokens(0), My.Resources.SIM_EVENT_SAP) Then
          ' Drops the first character of the timestamp field and takes the next 20; a shorter
          ' field throws.
          Dim ts As String = tokens(1).Substring(1, 20)
          Dim rs As String = tokens(2).Trim()
          Dim evTypeStr As String = tokens(3).Trim()
          Dim evDataStr As String
          If tokens.Length > 4 Then
            ' Extra tab-separated data pieces are joined with carriage returns, and the
            ' surrounding quotes are removed for this kind only.
            Dim joined As String = String.Join(vbCr, tokens, 4, tokens.Length - 4)
            evDataStr = joined.Trim(New Char() {""""c, "'"c})
          Else
            evDataStr = Nothing
          End If
          Dim evInfo As SimEventInfo = CreateSimEvent(ts, rs, evTypeStr, evDataStr)
          mEventList.Add(evInfo)
        ElseIf String.Equals(tokens(0), My.Resources.SIM_EVENT_USR) Then
          Dim ts As String = tokens(1).Substring(1, 20)
          Dim rs As String = tokens(2).Trim()
          Dim evTypeStr As String = tokens(3).Trim()
          Dim evDataStr As String
          If tokens.Length > 4 Then
            evDataStr = String.Join(vbCr, tokens, 4, tokens.Length - 4)
          Else
            evDataStr = Nothing
          End If
          Dim evInfo As SimEventInfo = CreateSimEvent(ts, rs, evTypeStr, evDataStr)
          mEventList.Add(evInfo)
        End If
      End While
    Finally
      sr.Close()
    End Try
  End Sub

  Public Sub GenerateEvents(ByVal OrderList As List(Of DataTypes.OrderDetail), ByVal ShufflePackages As Boolean)
    Dim GTINs As List(Of SGTIN96) = GenerateSGTIN96Values(OrderList)
    If ShufflePackages Then
      ShuffleList(GTINs)
    End If

    ' Register the sim events
    mEventList.Clear()

    ' Set up the starting timestamp
    mAddEventTimestamp = Now

    ' Start the simulation
    AddEvent(ShippingManager.ShipEventTypes.NothingToDo)

    Dim PrevGTIN As SGTIN96 = Nothing
    Dim aiiReply As SAPAIIControl.SAPReplyInfo = Nothing
    For Each GTIN As SGTIN96 In GTINs
      ' The reply starts with a Nothing Id; GetNextEvent fills it from the observation-ID queue
      ' when the event is fetched.
      aiiReply = CreateReply(Nothing, 0, "", "")
      AddEvent(ShippingManager.ShipEventTypes.NothingToDo)
      AddEvent(ShippingManager.ShipEventTypes.ScanGTIN, GTIN.GetHexString())
      AddEvent(ShippingManager.ShipEventTypes.SendSAPReply, aiiReply)

      ' Box removal and the box-type alarm clear happen only from the second package on, that is,
      ' once an earlier box exists.
      If PrevGTIN IsNot Nothing Then
        AddEvent(ShippingManager.ShipEventTypes.RemoveBoxLast)
      End If

      AddEvent(ShippingManager.ShipEventTypes.NothingToDo)
      AddEvent(ShippingManager.ShipEventTypes.ClearAlarmGTIN)

      If PrevGTIN IsNot Nothing Then
        AddEvent(ShippingManager.ShipEventTypes.NothingToDo)
        AddEvent(ShippingManager.ShipEventTypes.ClearAlarmBoxType)
      End If
      PrevGTIN = GTIN
    Next

    ' End the last box
    aiiReply = CreateReply(Nothing, 0, "", "")

    ' An empty order list yields only the opening NothingToDo event.
    If PrevGTIN IsNot Nothing Then
      AddEvent(ShippingManager.ShipEventTypes.RemoveBoxLast)
      AddEvent(ShippingManager.ShipEventTypes.NothingToDo)
      AddEvent(ShippingManager.ShipEventTypes.ClearAlarmGTIN)
    End If
  End Sub

  Public Sub StartSim()
    mObsIdQueue = New Queue(Of String)
    mStartTime = Now
    mIsRunning = True
  End Sub

  Public Sub StopSim()
    mIsRunning = False
  End Sub

  Public Sub Disable()
    StopSim()
    mIsEnabled = False
  End Sub

  ''' <summary>
  ''' Gets the current shipping count (used exclusively for simulation).
  ''' </summary>
  Public Function GetShippingCount() As Integer
    Return mShippingCount
  End Function

  Public Sub UpdateShippingCount(ByVal ShippingCount As Integer)
    mShippingCount = ShippingCount
  End Sub

  ''' <summary>
  ''' Fetches the next simulation event.
  ''' </summary>
  Public Function GetNextEvent() As ShippingManager.ShipEvent
    If Not Me.NextEventIsReady Then
      ' No events ready; return nothing
      Return Nothing
    End If

    ' Get the next event info
    Dim ev As ShippingManager.ShipEvent = mEventList(mNextEventIndex).Ev
    mNextEventIndex += 1
    If mNextEventIndex < mEventList.Count Then
      ' Offsets are measured from the first event, not the previous one: timestamps at t, t+1 and
      ' t+3 give offsets 1 and 3.
      mNextEventDeltaInSeconds = (mEventList(mNextEventIndex).Timestamp - mEventList(0).Timestamp).TotalSeconds
    Else
      ' Exhausted all events
      StopSim()

      ' Disable the simulation manager
      Disable()

      ' Set a target for impossibly far, far in the future
      mNextEventDeltaInSeconds = Long.MaxValue
    End If

    If ev.EventType = ShippingManager.ShipEventTypes.SendSAPReply Then
      ' Populate the observation ID
      Dim aiiReply As SAPAIIControl.SAPReplyInfo = CType(ev.Data, SAPAIIControl.SAPReplyInfo)
      ' Queue.Dequeue throws InvalidOperationException when no ID has been pushed.
      aiiReply.Id = mObsIdQueue.Dequeue
    End If

    Return ev
  End Function

  Public Sub PushObsId(ByVal ObsId As String)
    ' Works only after StartSim has created the queue.
    mObsIdQueue.Enqueue(ObsId)
  End Sub
#End Region

#Region "Component Methods"
  Protected Function CreateSimEvent(ByVal TimestampStr As String, ByVal RunStateStr As String, ByVal EvTypeStr As String, ByVal EvDataStr As String) As SimEventInfo
    ' Renames some event names from the log before parsing. Select Case takes only the first
    ' match, so the renames do not chain: CLEARALARMGTIN becomes CLEARALARMBOXTYPE and stops
    ' there.
    Select Case EvTypeStr
      Case My.Resources.SIM_EVENT_REMOVEBOXLAST
        EvTypeStr = My.Resources.SIM_EVENT_REMOVEBOX
      Case My.Resources.SIM_EVENT_CLEARALARMBOXTYPE
        EvTypeStr = My.Resources.SIM_EVENT_REMOVEBOXLAST
      Case My.Resources.SIMEVENT_CLEARALARMGTIN
        EvTypeStr = My.Resources.SIM_EVENT_CLEARALARMBOXTYPE
      Case My.Resources.SIM_EVENT_BEEP_SOLID
        EvTypeStr = My.Resources.SIM_EVENT_SCANGTIN
    End Select

    Dim ev As New SimEventInfo
    ' Date.Parse follows the current culture and throws on text it cannot read, and Enum.Parse is
    ' case-sensitive and throws on an unknown name.
    ev.Timestamp = Date.Parse(TimestampStr)
    ev.State = DirectCast([Enum].Parse(GetType(ShippingManager.RunStates), RunStateStr), ShippingManager.RunStates)
    ev.Ev = CreateShipEvent(EvTypeStr, EvDataStr)
    Return ev
  End Function

  Protected Function CreateShipEvent(ByVal ShipEventTypeStr As String, ByVal EvDataStr As String) As ShippingManager.ShipEvent
    ' The text must exactly match a ShipEventTypes member name, or Enum.Parse throws.
    Dim ShipEventType As ShippingManager.ShipEventTypes = DirectCast([Enum].Parse(GetType(ShippingManager.ShipEventTypes), ShipEventTypeStr), ShippingManager.ShipEventTypes)
    Dim data As Object = Nothing
    If EvDataStr IsNot Nothing Then
      Select Case ShipEventType
        Case ShippingManager.ShipEventTypes.SendSCC
          data = EvDataStr.Trim()
        Case ShippingManager.ShipEventTypes.SendSAPReply
          Dim parts As String()
          ' Body form, e.g. "(A,'5','ok','x')": the parentheses are trimmed, the text is split on
          ' commas, and the quotes are stripped from every field after the first, giving A, 5, ok
          ' and x. A value containing a comma splits early.
          If EvDataStr.Contains(My.Resources.BODY_DELIM) Then
            ' This has a body; strip the enclosing characters and the quotes around each value
            Dim ln As String = EvDataStr
            Dim inner As String = ln.Trim(New Char() {"("c, ")"c}).Trim()
            parts = inner.Split(New Char() {","c})
            For i As Integer = 1 To parts.Length - 1
              parts(i) = parts(i).Trim(New Char() {""""c, "'"c})
            Next
          Else
            parts = EvDataStr.Split(New Char() {","c})
          End If
          Dim aiiReply As New SAPAIIControl.SAPReplyInfo
          ' At least four fields are required, otherwise indexing throws. The second field must be
          ' numeric for CInt.
          aiiReply.Id = parts(0).Trim()
          aiiReply.MessageNum = CInt(parts(1).Trim())
          aiiReply.Message = parts(2).Trim()
          aiiReply.ExtCmd = parts(3).Trim()
          data = aiiReply
      End Select
    End If
    Return New ShippingManager.ShipEvent(ShipEventType, data)
  End Function

  ''' <summary>
  ''' Serial numbers run 1..N across every package, in order, line item and package order, so each
  ''' generated value is distinct.
  ''' </summary>
  Protected Function GenerateSGTIN96Values(ByVal OrderList As List(Of DataTypes.OrderDetail)) As List(Of SGTIN96)
    Dim NumSNs As ULong = 0UL
    Dim GTINs As New List(Of SGTIN96)

    For Each order As DataTypes.OrderDetail In OrderList
      For Each li As DataTypes.LineItemDetail In order.LineItems
        For Each pkg As DataTypes.PackageDetail In li.Packages
          NumSNs += 1UL
          Dim GTIN As New SGTIN96(0, pkg.GTINValue, NumSNs)
          GTINs.Add(GTIN)
        Next
      Next
    Next

    Return GTINs
  End Function

  ''' <summary>
  ''' Adds an event to the simulation list.
  ''' </summary>
  ''' <param name="EventTypeVal">The event type.</param>
  ''' <param name="DataVal">The event data.</param>
  Private Sub AddEvent(ByVal EventTypeVal As ShippingManager.ShipEventTypes, Optional ByVal DataVal As Object = Nothing)
    Dim ev As New ShippingManager.ShipEvent(EventTypeVal, DataVal)
    Dim evInfo As New SimEventInfo(mAddEventTimestamp, ShippingManager.RunStates.eNormalRunning, ev)
    mEventList.Add(evInfo)
    ' Each added event is stamped one second after the previous one.
    mAddEventTimestamp = mAddEventTimestamp.AddSeconds(1)
  End Sub

  Private Function CreateReply(ByVal Id As String, ByVal MsgNum As Integer, ByVal Msg As String, ByVal ExtCmd As String) As SAPAIIControl.SAPReplyInfo
    Dim aiiReply As New SAPAIIControl.SAPReplyInfo
    aiiReply.Id = Id
    aiiReply.MessageNum = MsgNum
    aiiReply.Message = Msg
    aiiReply.ExtCmd = ExtCmd
    Return aiiReply
  End Function

  Protected Sub ShuffleList(Of T)(ByRef List As List(Of T))
    ' The seed is the milliseconds since the minimum Date, reduced modulo Integer.MaxValue so it
    ' fits Random's Integer seed.
    Dim TS As TimeSpan = Date.Now.Subtract(New Date)
    Dim IntPortion As Integer = CInt(TS.TotalMilliseconds Mod Integer.MaxValue)
    Dim R As New Random(IntPortion)
    ' Runs 11 full Fisher–Yates passes over the list.
    For i As Integer = 0 To 10
      For n As Integer = List.Count - 1 To 1 Step -1
        ' Next(n + 1) returns 0..n inclusive, so an element can keep its place, which an unbiased
        ' shuffle requires.
        Dim k As Integer = R.Next(n + 1)
        Dim tmp As T = List(k)
        List(k) = List(n)
        List(n) = tmp
      Next
    Next i
  End Sub
#End Region

#End Region

End Class
