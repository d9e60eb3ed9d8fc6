Imports System.Collections.Concurrent
Imports Xunit

' XR400Control as frmMain.DevicesAndStart creates it, against the reader stand-in.
Public Class ReaderTests
    Implements IClassFixture(Of RfidHostFixture)

    Private ReadOnly mHosts As RfidHostFixture
    ''' <summary>
    ''' Each test gets a new reader connected to the same host on port 3000, and each test ends with
    ''' StopWithWait.
    ''' </summary>
    Private ReadOnly mReader As XR400Control
    ''' <summary>
    ''' Reader events are copied into blocking collections so the test thread can wait for them with
    ''' a timeout.
    ''' </summary>
    Private ReadOnly mStatus As New BlockingCollection(Of XR400Control.ReaderTask)
    Private ReadOnly mAntennas As New BlockingCollection(Of Boolean())
    Private ReadOnly mReads As New BlockingCollection(Of List(Of RFIDTag))

    Public Sub New(ByVal hosts As RfidHostFixture)
        mHosts = hosts
        mReader = New XR400Control("127.0.0.1", 3000, XR400Control.TagType.XR400, XR400Control.ReadTriggerControl.Off, XR400Control.FilterControl.Off)
        ' These values come back in the host's log checked later: 45 as power, 40 as write power
        ' and 3 as environment.
        mReader.AntConfiguration = New RfidReader.AntennaConfiguration(45, 40, 3, 0, RfidReader.TagType.GEN2)
        AddHandler mReader.StatusChange, Sub(s, task) mStatus.Add(task)
        AddHandler mReader.ReaderStatusChange, Sub(s, ant, comb) mAntennas.Add(ant)
        AddHandler mReader.RFIDTagsRead, Sub(s, tags) mReads.Add(tags)
        ' Tests wait for the first antenna status before using the reader.
        mReader.Start()
    End Sub

    Private Function NextRead(ByVal predicate As Func(Of List(Of RFIDTag), Boolean)) As List(Of RFIDTag)
        Dim tags As List(Of RFIDTag) = Nothing
        ' Reads that fail the predicate are discarded. A 5 second gap with no read at all returns
        ' Nothing.
        While mReads.TryTake(tags, 5000)
            If predicate(tags) Then Return tags
        End While
        Return Nothing
    End Function

    <Fact>
    Public Sub ConnectsAndConfiguresTheFourAntennas()
        Dim antennas As Boolean() = Nothing
        ' An antenna status shows the reader has been configured; only the first four flags are
        ' checked.
        Assert.True(mAntennas.TryTake(antennas, 10000))
        Assert.Equal({True, True, True, True}, antennas.Take(4))
        mReader.StopWithWait()
        ' What the reader received for each antenna, as the stand-in keeps it.
        For Each n In {1, 2, 3, 4}
            ' Each antenna's line must carry power 45, environment 3 and write power 40, with the
            ' GEN2 tag type expected as tag protocol 4.
            Assert.Contains(mHosts.Output, Function(line) line IsNot Nothing AndAlso line.StartsWith("rfid: antenna " & n & ": power 45, environment 3,") AndAlso line.EndsWith("tag protocol 4, write power 40"))
        Next
    End Sub

    ' A 96-bit tag comes with its EPC and antenna; a 64-bit one comes as 8 bytes, which is not an
    ' SGTIN-96; an empty field is no tag and no error.
    <Fact>
    Public Sub PresentedTagsArriveAndAnEmptyFieldIsNoError()
        Dim antennas As Boolean() = Nothing
        Assert.True(mAntennas.TryTake(antennas, 10000))
        ' Scanning starts only after configuration, so field reads begin arriving in mReads from
        ' here on.
        mReader.AutoScanning = True
        Try
            ' An empty read shows scanning runs with no tag in the field.
            Assert.NotNull(NextRead(Function(t) t.Count = 0))
            ' The tag is presented on antenna 2, which TagAntenna must then report.
            mHosts.Command("tag 3074257BF7194E4000001A85 2")
            Dim tags = NextRead(Function(t) t.Count > 0)
            Assert.Equal("3074257BF7194E4000001A85", BitConverter.ToString(tags(0).ToByteArray).Replace("-", ""))
            Assert.Equal(Antenna.ANTENNA2, tags(0).TagAntenna)
            Assert.Equal(RFIDProtocol.GEN2, tags(0).Protocol)

            ' An empty read in between keeps the next tag's read separate from this one.
            Assert.NotNull(NextRead(Function(t) t.Count = 0))
            ' No antenna is given for this tag.
            mHosts.Command("tag 0123456789ABCDEF")
            tags = NextRead(Function(t) t.Count > 0)
            Assert.Equal(8, tags(0).ToByteArray.Length)
            ' Asking an 8-byte tag for its SGTIN-96 value throws instead of returning Nothing.
            Assert.Throws(Of ArgumentException)(Function() tags(0).SGTIN96Value)

            Assert.NotNull(NextRead(Function(t) t.Count = 0))
            ' mStatus still holds every status since Start, because ToArray takes nothing out, and
            ' none of them may be Errored.
            Assert.DoesNotContain(XR400Control.ReaderTask.Errored, mStatus.ToArray())
        Finally
            mReader.StopWithWait()
        End Try
    End Sub

    <Fact>
    Public Sub DroppedConnectionIsAnErrorAndTheReaderReconnects()
        Dim antennas As Boolean() = Nothing
        Assert.True(mAntennas.TryTake(antennas, 10000))
        mReader.AutoScanning = True
        Try
            ' Dropped before the first field read, the connection could end while the reader is
            ' still being set up, which reconnects without an error.
            Assert.NotNull(NextRead(Function(t) True))
            ' The host drops the connection, and earlier statuses are skipped until Errored
            ' arrives.
            mHosts.Command("drop")
            Dim status As XR400Control.ReaderTask
            Do
                Assert.True(mStatus.TryTake(status, 10000))
            Loop Until status = XR400Control.ReaderTask.Errored
            ' A new antenna status shows the reader has reconnected and been configured again.
            Assert.True(mAntennas.TryTake(antennas, 10000))
            mHosts.Command("tag 3074257BF7194E4000001A85")
            ' A tag read after the reconnect shows that scanning has resumed.
            Assert.NotNull(NextRead(Function(t) t.Count > 0))
        Finally
            mReader.StopWithWait()
        End Try
    End Sub

End Class
