Imports System.IO
Imports System.Threading
Imports Xunit

' SAPDelivery, SAPAIIControl and SAPPingControl against the SAP stand-in and its delivery files
' (stubs/data/sap).
<Collection("sap")>
Public Class SapTests
    Implements IClassFixture(Of SapHostFixture)

    ''' <summary>
    ''' The shared host fixture, through which a test sends console commands that change the SAP
    ''' host's next reply.
    ''' </summary>
    Private ReadOnly mHosts As SapHostFixture

    ''' <summary>
    ''' xUnit builds a new SapTests for every test but passes the same class fixture each time, so
    ''' this only keeps a reference to it.
    ''' </summary>
    Public Sub New(ByVal hosts As SapHostFixture)
        mHosts = hosts
    End Sub

    <Fact>
    Public Sub DeliveryAndItsDocumentItemsComeFromTheDeliveryFile()
        Dim delDoc As DataTypes.DeliveryDocument = Nothing
        Dim errors As List(Of String) = Nothing
        ' GetDeliveryDocument reports success as its Boolean result and fills delDoc and errors
        ' through ByRef arguments, which is why both start as Nothing.
        Assert.True(SAPDelivery.GetInstance().GetDeliveryDocument("0080000001", delDoc, errors))
        Assert.Empty(errors)
        Assert.Equal("0000100001", delDoc.Delivery.BUPartner)
        Assert.Equal("ACME STORE 1042", delDoc.Delivery.ShipTo.Name)
        Assert.Equal("43215", delDoc.Delivery.ShipTo.PostCode)
        Assert.Equal("ACME STORES INC", delDoc.Delivery.BillTo.Name)
        Assert.Equal("0000300001", delDoc.Delivery.Carrier.VendorNumber)
        Assert.Equal("Regular", delDoc.Delivery.Type)
        ' Three end messages, then three items in Id order 000010, 000020, 000030 with expected
        ' quantities 3, 2, 1; Items(1) is the second item, 000020.
        Assert.Equal(3, delDoc.Delivery.EndMessage.Count)
        Assert.Equal({"000010", "000020", "000030"}, delDoc.Items.Select(Function(i) i.Id))
        Assert.Equal({3, 2, 1}, delDoc.Items.Select(Function(i) i.ExpQty))
        Assert.Equal("0614141000012", delDoc.Items(1).EAN)
        Assert.Equal("LOAD0001", delDoc.Items(1).LoadNumber)

        Dim items As List(Of DataTypes.DeliveryItem) = Nothing
        Dim errorText As String = Nothing
        ' GetDocumentItems returns a single error string instead of a list, and must yield the
        ' same ids and quantities as the full document fetched above.
        Assert.True(SAPDelivery.GetInstance().GetDocumentItems("0080000001", items, errorText))
        Assert.Equal({"000010", "000020", "000030"}, items.Select(Function(i) i.Id))
        Assert.Equal({3, 2, 1}, items.Select(Function(i) i.ExpQty))
    End Sub

    <Fact>
    Public Sub DeliveryWithoutShipToIsRefusedAndAnUnknownOneGivesAMessage()
        Dim delDoc As DataTypes.DeliveryDocument = Nothing
        Dim errors As List(Of String) = Nothing
        ' A delivery without a ship-to address fails with exactly one error, the no-ship-address
        ' constant.
        Assert.False(SAPDelivery.GetInstance().GetDeliveryDocument("0080000009", delDoc, errors))
        Assert.Equal({Constants.cSAPAIIErrorNoShipAddr}, errors)

        ' The variables from the refused call are reused; an unknown number must leave delDoc
        ' Nothing and appear in at least one error text.
        Assert.False(SAPDelivery.GetInstance().GetDeliveryDocument("0080009999", delDoc, errors))
        Assert.Contains(errors, Function(e) e.Contains("0080009999"))
        Assert.Null(delDoc)
    End Sub

    <Fact>
    Public Sub SavedDeliveryLoadsBackEqual()
        ' GetInstance hands back a shared object, so the save and load flags set below would carry
        ' into later tests unless reset.
        Dim sap = SAPDelivery.GetInstance()
        Dim fetched As DataTypes.DeliveryDocument = Nothing
        Dim loaded As DataTypes.DeliveryDocument = Nothing
        Dim errors As List(Of String) = Nothing
        Try
            ' The first fetch runs with saving on so the delivery is written to disk; the second
            ' runs with saving off and loading on, so it must come from that saved copy.
            sap.SaveDelInfoToHD = True
            Assert.True(sap.GetDeliveryDocument("0080000002", fetched, errors))
            sap.SaveDelInfoToHD = False
            sap.LoadDelInfoFromHD = True
            Assert.True(sap.GetDeliveryDocument("0080000002", loaded, errors))
        Finally
            sap.SaveDelInfoToHD = False
            sap.LoadDelInfoFromHD = False
        End Try
        Assert.Equal(fetched.Delivery.ShipTo.Name, loaded.Delivery.ShipTo.Name)
        Assert.Equal(fetched.Delivery.BUPartner, loaded.Delivery.BUPartner)
        ' Each item is reduced to Id, ProductId, ExpQty and EAN joined together, so item order and
        ' all four fields must survive the round trip.
        Assert.Equal(fetched.Items.Select(Function(i) i.Id & i.ProductId & i.ExpQty & i.EAN), loaded.Items.Select(Function(i) i.Id & i.ProductId & i.ExpQty & i.EAN))
    End Sub

    ' An observation is posted and answered; the stand-in then posts SAP's reply to the program's
    ' listener. After the console's "refuse" the next reply is SAP's refusal.
    <Fact>
    Public Sub ObservationIsPostedAndSAPsReplyIsReceived()
        Dim aii = SAPAIIControl.GetInstance()
        ' Replies are raised on the listener's side, so a BlockingCollection lets the test wait
        ' for them with a timeout.
        Dim replies As New Concurrent.BlockingCollection(Of SAPAIIControl.SAPReplyInfo)
        Dim handler As SAPAIIControl.ReplyReceivedFromSAPDelegate = Sub(r) replies.Add(r)
        AddHandler aii.ReplyReceivedFromSAP, handler
        ' The listener must run before sending, because SAP's reply arrives as a separate post to
        ' it, not as the result of the send.
        aii.StartAIIListener()
        Try
            Dim reply As SAPAIIControl.SAPReplyInfo = Nothing
            ' The send's True only means the post succeeded; the reply, awaited up to 10 seconds,
            ' must echo the observation id and reader id with message number 999 and extended
            ' command OK.
            Assert.True(aii.SendTagToSAP("", "Reader 1", "OBS-1", "3074257BF7194E4000001A85"))
            Assert.True(replies.TryTake(reply, 10000))
            Assert.Equal("OBS-1", reply.Id)
            Assert.Equal("Reader 1", reply.ReaderId)
            Assert.Equal(999, reply.MessageNum)
            Assert.Equal("OK", reply.ExtCmd)

            ' The refuse command changes the host's next answer; the half-second sleep gives it
            ' time to apply before the two-tag send, whose reply must carry message number 101.
            mHosts.Command("refuse")
            Thread.Sleep(500)
            Assert.True(aii.SendTagsToSAP("", "Reader 1", "OBS-2", New List(Of String) From {"3074257BF7194E4000001A85", "3074257BF7194E4000001A86"}))
            Assert.True(replies.TryTake(reply, 10000))
            Assert.Equal("OBS-2", reply.Id)
            Assert.Equal(101, reply.MessageNum)
        Finally
            ' Unhooking and stopping in Finally keeps the shared instance from feeding this test's
            ' collection or holding its listener open in later tests.
            RemoveHandler aii.ReplyReceivedFromSAP, handler
            aii.StopAIIListener()
        End Try
    End Sub

End Class

' The ping thread asks SAP every two minutes; its status follows the stand-in up, then stopped.
<Collection("sap")>
Public Class SapPingTests
    Implements IClassFixture(Of SapHostFixture)

    Private ReadOnly mHosts As SapHostFixture

    Public Sub New(ByVal hosts As SapHostFixture)
        mHosts = hosts
    End Sub

    ' A subscriber that throws ends the ping loop; Start then starts a new one.
    <Fact>
    Public Sub PingStatusFollowsTheServer()
        Dim ping = SAPPingControl.GetInstance()
        Dim changes As New Concurrent.BlockingCollection(Of Boolean)
        Dim handler As SAPPingControl.StatusChangedDelegate = Sub(s) changes.Add(s)
        Dim throwing As SAPPingControl.StatusChangedDelegate = Sub(s) Throw New InvalidOperationException("subscriber")
        AddHandler ping.StatusChanged, handler
        ' A loop that an earlier test (the main window's close) stopped ends only after its
        ' two-minute sleep, and Start is ignored until then.
        Dim running = GetType(SAPPingControl).GetField("mIsRunning", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' The private mIsRunning flag is read by reflection, waiting up to 150 seconds, longer
        ' than one two-minute sleep, so the Start below is not ignored.
        Assert.True(SpinWait.SpinUntil(Function() Not CBool(running.GetValue(ping)), 150000))
        ping.Start()
        Try
            ' Status turns True after a ping reaches the running host; the 150-second limit covers
            ' a full ping interval.
            Assert.True(SpinWait.SpinUntil(Function() ping.Status, 150000))
            ' The throwing subscriber is added only after the status is True, and disposing the
            ' fixture takes the host down so a later ping fails.
            AddHandler ping.StatusChanged, throwing
            mHosts.Dispose()
            Dim status As Boolean
            ' Statuses are drained until a False arrives, skipping any True still queued from
            ' before the shutdown.
            Do
                Assert.True(changes.TryTake(status, 150000))
            Loop While status
            ' The throwing subscriber should have ended the loop, so mIsRunning must clear within
            ' 5 seconds, and a fresh Start must set it again at once.
            Assert.True(SpinWait.SpinUntil(Function() Not CBool(running.GetValue(ping)), 5000))
            ping.Start()
            Assert.True(CBool(running.GetValue(ping)))
        Finally
            ping.Stop()
            RemoveHandler ping.StatusChanged, handler
            RemoveHandler ping.StatusChanged, throwing
        End Try
    End Sub

End Class
