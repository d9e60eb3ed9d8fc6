' Turns hardware and host callbacks into queued ship events, and gives the class its logging
' helpers. Digital input changes, RFID tag lists, printer notices and SAP replies each become one
' or more QueueEvent calls, so they are not handled here directly. Each logging helper builds a
' string array, joins it with Tokens.BuildDelimitedString and passes the result down through
' LogEntry or LogDetailed to WriteLog. Every helper is marked Conditional on INCLUDE_LogMessage,
' so a call to it is compiled only where that symbol is defined, and each file of the partial
' class decides this for its own calls.
#Const INCLUDE_LogMessage = True
Imports NA.UtilityManager
Imports Outbound_Verify.SAPAIIControl
Imports Holders

Partial Public Class ShippingManager

   '==========================================================================
   ' Private Members
   '==========================================================================

#Region " Private Methods "

   Private Sub ClearOutputs()
      ' Switches every output off. It does nothing when no board is attached.
      If (Not _dioControl Is Nothing) Then _dioControl.SetAllOutputs(DIOControl.SWITCH_OFF)
   End Sub

#Region " Event handlers "
   ''' <summary>
   ''' ChangedInputPortValue is a bit mask of the inputs that changed, so only changed bits are
   ''' handled. For example, if the port 0 bit is set in both masks, _allowSkip becomes True and
   ''' DoorClosed is queued. If both bits changed in one call, two events are queued, port 0 first.
   ''' </summary>
   Private Sub OnInputsChanged(ByVal DIOBoard As DIOControl, ByVal ChangedInputPortValue As UInt16, ByVal NewInputPortValue As UInt16)
      Try
         If (ChangedInputPortValue And DIOControl.INPUT_PORT0) = DIOControl.INPUT_PORT0 Then
            ' The flag takes the new level of input 0 before the matching event is queued.
            _allowSkip = (NewInputPortValue And DIOControl.INPUT_PORT0) = DIOControl.INPUT_PORT0
            If _allowSkip Then
               QueueEvent(ShipEventTypes.DoorClosed, Nothing)
            Else
               QueueEvent(ShipEventTypes.DoorOpened, Nothing)
            End If
         End If

         If (ChangedInputPortValue And DIOControl.INPUT_PORT1) = DIOControl.INPUT_PORT1 Then
            ' Input 1 works the same way: the flag takes its new level, then a blocked or cleared
            ' event is queued.
            _autoAdvance = (NewInputPortValue And DIOControl.INPUT_PORT1) = DIOControl.INPUT_PORT1
            If _autoAdvance Then
               QueueEvent(ShipEventTypes.VestStationLightBarrierBlocked, Nothing)
            Else
               QueueEvent(ShipEventTypes.VestStationLightBarrierCleared, Nothing)
            End If
         End If

      Catch ex As Exception
         ' The AppStartup entry is not Conditional, so it is written even where LogException calls
         ' are compiled out.
         LogException(ex)
         AppStartup.WriteLogEntry(EmbeddedStringReader.ReadString(66594) & ExceptionManager.GetMessagePath(ex), New Object() {})
      End Try
   End Sub


   ''' <summary>
   ''' Queues one MCCom event per tag, in list order, with the tag ID as the event data. An empty
   ''' list queues nothing. If a call fails partway, the events queued before the failure stay
   ''' queued.
   ''' </summary>
   Private Sub ProcessRfidTags(ByVal RFIDControl As XR400Control, ByVal RFIDTagList As System.Collections.Generic.List(Of RFIDTag))
      Try
         For Each RFIDTag As RFIDTag In RFIDTagList
            QueueEvent(ShipEventTypes.MCCom, RFIDTag.TagID)
         Next

      Catch ex As Exception
         LogException(ex)
         AppStartup.WriteLogEntry(EmbeddedStringReader.ReadString(66701) & ExceptionManager.GetMessagePath(ex), New Object() {})
      End Try
   End Sub


   ''' <summary>
   ''' Queues a ReceivePrinterReply event with no data.
   ''' </summary>
   Private Sub NotifyPrinterStatus(ByVal PrinterControl As PrinterControl)
      Try
         QueueEvent(ShipEventTypes.ReceivePrinterReply, Nothing)

      Catch ex As Exception
         LogException(ex)
         AppStartup.WriteLogEntry(EmbeddedStringReader.ReadString(66812) & ExceptionManager.GetMessagePath(ex), New Object() {})
      End Try
   End Sub

#End Region
   ''' <summary>
   ''' The reply object becomes the event data, and LogShipEvent checks for this type to log its
   ''' fields.
   ''' </summary>
   Public Sub ReplyFromSAP(ByVal ReplyInfo As SAPAIIControl.SAPReplyInfo)
      QueueEvent(ShipEventTypes.SAPReplyRead, ReplyInfo)
   End Sub


#Region " Debug and Trace related Methods "

#Region " Specicalized Logging methods "

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogOrderDetail(ByVal aOrderDetail As DataTypes.OrderDetail)
      ' Writes a header entry with the delivery document number, then one entry per line item.
      LogDetailed("STATS_LineItem", "LineItem", aOrderDetail.DelDoc.DocNum)

      'DelDocNum" + "|" + " LineNum" + "|" + " ProductID" + "|" + " GTIN" + "|" + " Expect Qty" + "|" + " Current Qty" + "|" + " TBD Qty"
      For Each Line As DataTypes.LineItemDetail In aOrderDetail.LineItems
         Dim LineToken() As String
         ' An upper bound of 6 gives seven slots, one for each column in the header comment above.
         ReDim LineToken(6)
         LineToken(0) = Line.DocNum
         LineToken(1) = Line.LineNum
         LineToken(2) = Line.ProductId
         LineToken(3) = Line.GTINValue.ToString
         LineToken(4) = Line.ExpQty
         LineToken(5) = Line.CurrentQty
         LineToken(6) = Line.TBDQty

         LogDetailed("STATS_LineItem", "LineItem", Tokens.BuildDelimitedString(Tokens.Context.PARSE_EXECUTION, LineToken))
      Next
   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogPackageDetail(ByVal Description As String, ByVal aOrderDetail As DataTypes.PackageDetail)

      If aOrderDetail IsNot Nothing Then

         Dim SSCC96Value As String
         Dim SGTIN96Value As String
         ' A missing encoding is logged as the text "None", so the column still holds a value.
         If aOrderDetail.SSCC96Value IsNot Nothing Then SSCC96Value = aOrderDetail.SSCC96Value.GetEncodingString Else SSCC96Value = "None"
         If aOrderDetail.SGTIN96Value IsNot Nothing Then SGTIN96Value = aOrderDetail.SGTIN96Value.GetEncodingString Else SGTIN96Value = "None"
         Dim ReplyMsgNum As String
         ReplyMsgNum = ""
         ' The reply number is logged only when it is at least SAPMessageNum1. Otherwise the
         ' column is an empty string.
         If aOrderDetail.SAPReplyMsgNum >= SAPMessageNum1 Then
            ReplyMsgNum = aOrderDetail.SAPReplyMsgNum
         End If

         Dim LineToken() As String

         ReDim LineToken(11)
         LineToken(0) = aOrderDetail.DocNum
         LineToken(1) = aOrderDetail.LineNum
         LineToken(2) = aOrderDetail.ProductId
         LineToken(3) = aOrderDetail.GTINValue.ToString
         LineToken(4) = aOrderDetail.DeliveryCartonNum
         LineToken(5) = aOrderDetail.LineItemPkgNum
         LineToken(6) = aOrderDetail.LineItem.ExpQty
         LineToken(7) = SSCC96Value
         LineToken(8) = SGTIN96Value
         LineToken(9) = ReplyMsgNum

         LogDetailed("STATS_PackageItem", Description, Tokens.BuildDelimitedString(Tokens.Context.PARSE_EXECUTION, LineToken))

      Else

         ' A missing package is logged as "None" under the caller's description.
         LogDetailed("STATS_PackageItem", Description, "None")

      End If

   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogShipEvent(ByVal RunState As RunStates, ByVal evt As ShipEvent)

      ' SAPReplyInfo data is logged field by field, other data is converted with CStr, and an
      ' event without data is logged with only the run state and event type.
      If evt.Data IsNot Nothing Then

         Dim LineToken() As String = Nothing
         If TypeOf (evt.Data) Is SAPReplyInfo Then
            Dim Reply As SAPReplyInfo = CType(evt.Data, SAPReplyInfo)
            ReDim LineToken(4)
            LineToken(0) = Reply.Id
            LineToken(1) = Reply.MessageNum
            LineToken(2) = Reply.Message
            LineToken(3) = Reply.ExtCmd
         Else
            ReDim LineToken(0)
            LineToken(0) = CStr(evt.Data)
         End If
         LogEntry("STATS_Event", "Event", RunState, evt.EventType, Tokens.BuildDelimitedString(Tokens.Context.PARSE_EXECUTION, LineToken))
      Else
         LogEntry("STATS_Event", "Event", RunState, evt.EventType)
      End If

   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogInfo(ByVal Title As String, ByVal Message As String, ByVal ParamArray Args() As Object)
      ' LogInfo, LogStatus and LogAlert differ only in the category string they read, and all of
      ' them go through LogDetailed.
      LogDetailed(EmbeddedStringReader.ReadString(67019), Title, Message, Args)
   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogStatus(ByVal Title As String, ByVal Message As String, ByVal ParamArray Args() As Object)
      LogDetailed(EmbeddedStringReader.ReadString(67028), Title, Message, Args)
   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogAlert(ByVal Title As String, ByVal Message As String, ByVal ParamArray Args() As Object)
      LogDetailed(EmbeddedStringReader.ReadString(29405), Title, Message, Args)
   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogException(ByVal ex As Exception)
      ' The exception message and its message path are the format arguments for the second string.
      LogEntry(EmbeddedStringReader.ReadString(67037), EmbeddedStringReader.ReadString(67002), ex.Message, ExceptionManager.GetMessagePath(ex))
   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogEntry(ByVal Category As String, ByVal Message As String, ByVal ParamArray Args() As Object)
      Dim LineToken() As String
      ReDim LineToken(1)
      LineToken(0) = Category
      ' Message is a composite format string. Braces in it are read as placeholders, and
      ' String.Format throws FormatException if a placeholder index has no matching argument.
      LineToken(1) = String.Format(Message, Args)
      WriteLog(Tokens.BuildDelimitedString(Tokens.Context.PARSE_EXECUTION, LineToken))
   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub LogDetailed(ByVal Category As String, ByVal Title As String, ByVal Message As String, ByVal ParamArray Args() As Object)
      Dim LineToken() As String
      ReDim LineToken(2)
      LineToken(0) = Category
      LineToken(1) = Title
      ' Same formatting rule as in LogEntry: the title stays literal and only Message is formatted
      ' with Args.
      LineToken(2) = String.Format(Message, Args)
      WriteLog(Tokens.BuildDelimitedString(Tokens.Context.PARSE_EXECUTION, LineToken))
   End Sub

   <System.Diagnostics.Conditional("INCLUDE_LogMessage")> _
   Private Sub WriteLog(ByVal Message As String, ByVal ParamArray Args() As Object)
      Dim Text As String = String.Format(Message, Args)
      ' The time stamp is taken with Now at write time, not when the event happened.
      WriteLogEntry(EmbeddedStringReader.ReadString(67050), EmbeddedStringReader.ReadString(67149), Now, Text)
   End Sub

#End Region

#End Region

#End Region

End Class
