Imports System.Collections.Concurrent
Imports Xunit

' DIOControl as frmMain.DevicesAndStart starts it, against the I/O base stand-in.
Public MustInherit Class DigitalIOTestBase
    Implements IClassFixture(Of DioHostFixture), IDisposable

    Protected ReadOnly mHosts As DioHostFixture
    Protected ReadOnly mDio As New DIOControl()
    Protected ReadOnly mEvents As New BlockingCollection(Of String)

    Protected Sub New(ByVal hosts As DioHostFixture)
        mHosts = hosts
        AddHandler mDio.ConnectionStateChanged, Sub(s, connected) mEvents.Add("connected " & connected)
        AddHandler mDio.InputsChanged, Sub(s, changed, value) mEvents.Add(String.Format("inputs {0} {1}", changed, value))
        AddHandler mDio.OutputsChanged, Sub(s, changed, value) mEvents.Add(String.Format("outputs {0} {1}", changed, value))
    End Sub

    ''' <summary>
    ''' Takes queued events in arrival order, waiting up to 10 s for each, and drops any that do not
    ''' start with the prefix. It returns "none" once a 10 s wait passes with nothing queued.
    ''' </summary>
    Protected Function NextEvent(ByVal prefix As String) As String
        Dim e As String = Nothing
        While mEvents.TryTake(e, 10000)
            If e.StartsWith(prefix) Then Return e
        End While
        Return "none"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mDio.Stop()
        Threading.Thread.Sleep(200)
        mDio.SetIPAddress("127.0.0.2")
    End Sub

End Class

<Collection("dio")>
Public Class DigitalIOTests
    Inherits DigitalIOTestBase

    Public Sub New(ByVal hosts As DioHostFixture)
        MyBase.New(hosts)
    End Sub

    ' An address where no base answers is a lost connection; the stand-in's address connects.
    <Fact>
    Public Sub ConnectsToTheBaseAtItsAddress()
        mDio.SetIPAddress("127.0.0.3")
        mDio.Start()
        Assert.Equal("connected False", NextEvent("connected"))
        mDio.SetIPAddress("127.0.0.2")
        Assert.Equal("connected True", NextEvent("connected"))
        Assert.True(mDio.IsConnected)
        ' A second device connects while the first stays connected.
        Dim second As New HEIDevice(Net.IPAddress.Parse("127.0.0.2"))
        Assert.True(second.Connect())
        second.Close()
    End Sub

    <Fact>
    Public Sub InputsAreRaisedAndOutputsReachTheBase()
        mDio.SetIPAddress("127.0.0.2")
        mDio.SetAllOutputs(0)
        mDio.Start()
        Threading.Thread.Sleep(500)
        mHosts.Command("input 1 on")
        ' Input 1 maps to bit 1, so both the changed mask and the new value are 2.
        Assert.Equal("inputs 2 2", NextEvent("inputs"))
        Assert.True(mDio(1))

        mDio.SetAllOutputs(5)
        Assert.Equal("outputs 5 5", NextEvent("outputs"))
        Assert.Contains(mHosts.Output, Function(line) line = "dio: outputs 00000101")
        Assert.True(mDio.OutputState(2))
        mDio.SetOutputState(1, True)
        ' Setting bit 1 gives changed mask 2 and turns 5 into 7; clearing bit 0 next gives changed
        ' mask 1 and leaves 6.
        Assert.Equal("outputs 2 7", NextEvent("outputs"))
        mDio.SetOutputState(0, False)
        Assert.Equal("outputs 1 6", NextEvent("outputs"))

        mHosts.Command("input 1 off")
        Assert.Equal("inputs 2 0", NextEvent("inputs"))
    End Sub

    ' Slot blocks written by BuildIOData parse back whole, a 255-byte block in the long form.
    <Fact>
    Public Sub IODataParsesBackAsBuilt()
        Dim first As New HEISlotIOData With {.SlotNum = 0, .IODataFormat = HeiProtocol.VarDataCode.BitOut, .IOData = {1, 2, 3}}
        Dim second As New HEISlotIOData With {.SlotNum = 1, .IODataFormat = HeiProtocol.VarDataCode.BitOut, .IOData = Enumerable.Repeat(CByte(9), 255).ToArray()}
        Dim slots = HeiProtocol.ParseIOData(HeiProtocol.BuildIOData({first, second}, False))
        Assert.Equal({CByte(1), CByte(2), CByte(3)}, slots(0).IOData)
        Assert.Equal(second.IOData, slots(1).IOData)
    End Sub

End Class

<Collection("dio")>
Public Class DigitalIOStopTests
    Inherits DigitalIOTestBase

    Public Sub New(ByVal hosts As DioHostFixture)
        MyBase.New(hosts)
    End Sub

    <Fact>
    Public Sub StoppingTheBaseIsALostConnection()
        mDio.SetIPAddress("127.0.0.2")
        mDio.Start()
        Threading.Thread.Sleep(500)
        Assert.True(mDio.IsConnected)
        mHosts.Dispose()
        Assert.Equal("connected False", NextEvent("connected"))
    End Sub

End Class
