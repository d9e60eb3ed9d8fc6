Imports System.Collections.Concurrent
Imports Xunit

' ShippingManager as frmMain.DevicesAndStart initializes it (reader, three printers, digital I/O), with the I/O
' base stand-in. Tags cannot be matched while RFIDTag's hidden ID format reads as empty, so these
' tests drive the run's controls and the allow-skip input.
<Collection("dio")>
Public Class ShippingRunTests
    Implements IClassFixture(Of DioHostFixture)

    Private Shared ReadOnly Manager As ShippingManager = ShippingManager.GetInstance()
    Private Shared ReadOnly States As New BlockingCollection(Of ShippingManager.RunStates)
    Private Shared Reader As XR400Control
    Private Shared Dio As DIOControl
    Private ReadOnly mHosts As DioHostFixture

    Public Sub New(ByVal hosts As DioHostFixture)
        mHosts = hosts
        If Reader Is Nothing Then
            Reader = New XR400Control("127.0.0.1", 3000, XR400Control.TagType.XR400, XR400Control.ReadTriggerControl.Off, XR400Control.FilterControl.Off)
            Dio = New DIOControl()
            Dio.SetIPAddress("127.0.0.2")
            Dio.Start()
            Manager.Initialize(Reader, New PrinterControl, New PrinterControl, New PrinterControl, Dio)
            AddHandler Manager.StateChange, Sub(m, state) States.Add(state)
        End If
    End Sub

    Private Shared Function NextState() As ShippingManager.RunStates
        Dim state As ShippingManager.RunStates = CType(-1, ShippingManager.RunStates)
        States.TryTake(state, 5000)
        Return state
    End Function

    Private Shared Function Delivery() As List(Of DataTypes.OrderDetail)
        Return New List(Of DataTypes.OrderDetail) From {New DataTypes.OrderDetail(New DataTypes.DeliveryDocument("0080000001"))}
    End Function

    ' A stopped run can be started again.
    <Fact>
    Public Sub StoppedRunStartsAgain()
        Assert.True(Manager.Start(Delivery(), False))
        Assert.Equal(ShippingManager.RunStates.Running, NextState())
        Manager.Stop()
        Assert.Equal(ShippingManager.RunStates.Stopped, NextState())
        Assert.True(Manager.Start(Delivery(), False))
        Assert.Equal(ShippingManager.RunStates.Running, NextState())
        Manager.Stop()
        Assert.Equal(ShippingManager.RunStates.Stopped, NextState())
    End Sub

    ' The reader scans on while paused only when allow skip (input 0) is on; the auto-advance input
    ' changing alone leaves allow skip as it is.
    <Fact>
    Public Sub AllowSkipFollowsOnlyItsOwnInput()
        Assert.True(Manager.Start(Delivery(), False))
        Assert.Equal(ShippingManager.RunStates.Running, NextState())
        mHosts.Command("input 1 on")
        Threading.Thread.Sleep(1000)
        Manager.Pause()
        Assert.Equal(ShippingManager.RunStates.Paused, NextState())
        Assert.False(Reader.AutoScanning)
        Manager.Resume()
        Assert.Equal(ShippingManager.RunStates.Running, NextState())
        mHosts.Command("input 0 on")
        Threading.Thread.Sleep(1000)
        Manager.Pause()
        Assert.Equal(ShippingManager.RunStates.Paused, NextState())
        Assert.True(Reader.AutoScanning)
        Manager.Stop()
        Assert.Equal(ShippingManager.RunStates.Stopped, NextState())
    End Sub

End Class
