Imports System.IO
Imports RenleTro
Imports Xunit

' The shipping-run simulation (SimulationManager) driven as its caller drives it (see
' examples/Simulation).
Public Class SimulationTests

    ''' <summary>
    ''' The manager is a shared instance, so each test initializes it again before generating or
    ''' loading events.
    ''' </summary>
    Private ReadOnly mSimulation As SimulationManager = SimulationManager.GetInstance()

    ' Releases events until the manager stops, each with the seconds since the first was released.
    Private Function Released() As List(Of Tuple(Of Double, ShippingManager.ShipEvent))
        Dim events As New List(Of Tuple(Of Double, ShippingManager.ShipEvent))
        Dim started As Date = Date.Now
        ' The ten-second cap ends the loop even if the manager never stops running.
        While mSimulation.IsRunning AndAlso Date.Now < started.AddSeconds(10)
            Dim ev = mSimulation.GetNextEvent()
            ' Nothing means no event is due yet, so the loop sleeps 5 ms rather than spinning;
            ' each event is stamped with real seconds since the loop began.
            If ev IsNot Nothing Then events.Add(Tuple.Create((Date.Now - started).TotalSeconds, ev)) Else Threading.Thread.Sleep(5)
        End While
        Return events
    End Function

    Private Function LoadedFrom(ByVal ParamArray lines() As String) As String
        ' The lines go to a new temporary file, and Initialize uses the same arguments as the
        ' generated-events test before LoadEvents reads it.
        Dim eventFile = Path.GetTempFileName()
        File.WriteAllLines(eventFile, lines)
        mSimulation.Initialize(10000001, 20.0)
        mSimulation.LoadEvents(eventFile)
        Return eventFile
    End Function

    ' A two-package order's events come out in their order, one per simulated second (0.05 s at
    ' multiplier 20), each SAP reply with the next observation id; the manager ends disabled.
    <Fact>
    Public Sub GeneratedEventsComeOutInTimeOrderAndDisableTheManager()
        Dim delDoc As New DataTypes.DeliveryDocument("0080000001")
        delDoc.Items.Add(New DataTypes.DeliveryItem With {.ExpQty = 2, .EAN = "00614141123452"})
        Dim order As New DataTypes.OrderDetail(delDoc)
        Dim line As New DataTypes.LineItemDetail(order, delDoc.Items(0), 1, New GS1.GTIN(delDoc.Items(0).EAN, 0, False), True, False)
        order.AddLineItem(line)
        ' Two packages, cartons 1 and 2, each with an SSCC96 built from its carton number, match
        ' the item's ExpQty of 2.
        line.Packages = Enumerable.Range(1, 2).Select(Function(carton) New DataTypes.PackageDetail(line, carton, carton, New RFID.EPCglobal.SSCC96(0, 5, 614141UL, CULng(carton)))).ToList()

        mSimulation.Initialize(10000001, 20.0)
        mSimulation.GenerateEvents(New List(Of DataTypes.OrderDetail) From {order}, False)
        mSimulation.StartSim()
        ' Pushed ids are handed to the SAP reply events in push order, which the later assertion
        ' checks as OBS-1 then OBS-2.
        mSimulation.PushObsId("OBS-1")
        mSimulation.PushObsId("OBS-2")
        Dim events = Released()

        Assert.Equal("NothingToDo NothingToDo ScanGTIN SendSAPReply NothingToDo ClearAlarmGTIN NothingToDo ScanGTIN SendSAPReply RemoveBoxLast NothingToDo ClearAlarmGTIN NothingToDo ClearAlarmBoxType RemoveBoxLast NothingToDo ClearAlarmGTIN",
                     String.Join(" ", events.Select(Function(e) e.Item2.EventType)))
        Assert.Equal({"OBS-1", "OBS-2"}, events.Select(Function(e) TryCast(e.Item2.Data, SAPAIIControl.SAPReplyInfo)).Where(Function(r) r IsNot Nothing).Select(Function(r) r.Id))
        ' Index 7 is the second ScanGTIN, whose data must be the hex of an SGTIN96 with the line's
        ' GTIN and serial 2, the second package.
        Assert.Equal(New RFID.EPCglobal.SGTIN96(0, line.GTINValue, 2UL).GetHexString(), events(7).Item2.Data)
        ' Seventeen events one simulated second apart put the last at 16 simulated seconds, 16 /
        ' 20 = 0.8 s real; 3.0 leaves room for scheduling delay.
        Assert.InRange(events.Last().Item1, 16 / 20.0, 3.0)
        Assert.False(mSimulation.IsEnabled)
    End Sub

    ' A loaded event file gives its events back, with a SAP reply's body fields; other lines are
    ' skipped.
    <Fact>
    Public Sub LoadedFileGivesItsEventsBack()
        ' Each line has tab-separated fields: source, bracketed time, run state, event type and
        ' optional data; the line starting with # is not an event.
        LoadedFrom("SAP" & vbTab & "[2026-12-15 08:00:00Z]" & vbTab & "Running" & vbTab & "SendSCC" & vbTab & "106141412345678908",
                   "# a note",
                   "SAP" & vbTab & "[2026-12-15 08:00:01Z]" & vbTab & "Running" & vbTab & "SendSAPReply" & vbTab & "(OBS-9,999,'Goods issued','')",
                   "USR" & vbTab & "[2026-12-15 08:00:02Z]" & vbTab & "Paused" & vbTab & "NothingToDo")
        mSimulation.StartSim()
        mSimulation.PushObsId("OBS-1")
        Dim events = Released().Select(Function(e) e.Item2).ToList()

        ' Events with no or string data are compared by ToString, which gives "type, data" for
        ' SendSCC; the reply event is compared by type only.
        Assert.Equal({"SendSCC, 106141412345678908", "SendSAPReply", "NothingToDo"}, events.Select(Function(e) If(e.Data Is Nothing OrElse TypeOf e.Data Is String, e.ToString(), e.EventType.ToString())))
        Dim reply = DirectCast(events(1).Data, SAPAIIControl.SAPReplyInfo)
        ' The reply's Id is the pushed OBS-1, not the OBS-9 in the file, while message number and
        ' text come from the file's parenthesized body.
        Assert.Equal({"OBS-1", "999", "Goods issued"}, {reply.Id, CStr(reply.MessageNum), reply.Message})
    End Sub

End Class
