' Example: the caller's part of the program's shipping-run simulation (SimulationManager). It
' builds a one-delivery order list with DataTypes as the main window's Start does, generates the
' simulation's events from it, runs them at a high time multiplier and prints each event as it is
' released until the manager stops; then it writes a small event file, loads it and prints those
' events too.
Imports System.IO
Imports System.Threading
Imports Outbound_Verify
Imports RenleTro

Module Program

    Sub Main()
        Dim simulation = SimulationManager.GetInstance()

        ' The first SSCC-96 serial reference: line 1, shipping count 1.
        simulation.Initialize(10000001, 20.0)
        simulation.GenerateEvents(New List(Of DataTypes.OrderDetail) From {BuildOrder()}, False)
        simulation.StartSim()
        ' One observation id per package, as the run posts each package to SAP; each SAP reply
        ' released takes the next one.
        simulation.PushObsId("OBS-0001")
        simulation.PushObsId("OBS-0002")
        PrintEvents(simulation)

        Dim eventFile = Path.Combine(Path.GetTempPath(), "simulation-events.txt")
        File.WriteAllLines(eventFile, {
            "SAP" & vbTab & "[2026-12-15 08:00:00Z]" & vbTab & "Running" & vbTab & "ScanGTIN",
            "SAP" & vbTab & "[2026-12-15 08:00:01Z]" & vbTab & "Running" & vbTab & "SendSCC" & vbTab & "106141412345678908",
            "SAP" & vbTab & "[2026-12-15 08:00:02Z]" & vbTab & "Running" & vbTab & "SendSAPReply" & vbTab & "(OBS-0003,999,'Goods issued','')",
            "USR" & vbTab & "[2026-12-15 08:00:04Z]" & vbTab & "Paused" & vbTab & "NothingToDo"})
        Console.WriteLine("Loaded from " & eventFile & ":")
        simulation.Initialize(10000001, 20.0)
        simulation.LoadEvents(eventFile)
        simulation.StartSim()
        simulation.PushObsId("OBS-0003")
        PrintEvents(simulation)
    End Sub

    ' A delivery of two cartons of one product, built as BuildOrderDetail builds it: the order,
    ' its line item with the product's GTIN-14, and a package with its own SSCC-96 per carton.
    Private Function BuildOrder() As DataTypes.OrderDetail
        Dim delDoc As New DataTypes.DeliveryDocument("0080000001")
        delDoc.Items.Add(New DataTypes.DeliveryItem With {.Id = "000010", .ProductId = "100001", .Description = "Stroller, city", .ExpQty = 2, .ActQty = 2, .EAN = "00614141123452"})
        Dim order As New DataTypes.OrderDetail(delDoc)
        Dim line As New DataTypes.LineItemDetail(order, delDoc.Items(0), 1, New GS1.GTIN(delDoc.Items(0).EAN, 0, False), True, False)
        order.AddLineItem(line)
        line.Packages = Enumerable.Range(1, line.ExpQty).Select(Function(carton) New DataTypes.PackageDetail(line, carton, carton, New RFID.EPCglobal.SSCC96(0, 5, 614141UL, CULng(10000000 + carton)))).ToList()
        Return order
    End Function

    ' Prints each event when GetNextEvent releases it, until the manager stops.
    Private Sub PrintEvents(ByVal simulation As SimulationManager)
        Dim started = Date.Now
        While simulation.IsRunning
            Dim released = simulation.GetNextEvent()
            If released Is Nothing Then
                Thread.Sleep(5)
                Continue While
            End If
            Dim reply = TryCast(released.Data, SAPAIIControl.SAPReplyInfo)
            Console.WriteLine("{0,6:0.00} s  {1}", (Date.Now - started).TotalSeconds,
                              If(reply Is Nothing, released.ToString(), String.Format("{0}: {1} {2} {3}", released.EventType, reply.Id, reply.MessageNum, reply.Message)))
        End While
    End Sub

End Module
