Imports Xunit

' DropShipManager as frmMain.DevicesAndStart starts it, against the ConnectShip and SQL Server stand-ins.
<Collection("sql")>
Public Class DropShipTests
    Implements IClassFixture(Of DropShipHostFixture)

    ''' <summary>
    ''' xUnit hands every test in this class the same fixture, so Output keeps every line the hosts
    ''' have printed since they started, not just this test's lines.
    ''' </summary>
    Private ReadOnly mHosts As DropShipHostFixture

    Public Sub New(ByVal hosts As DropShipHostFixture)
        mHosts = hosts
    End Sub

    <Fact>
    Public Sub InitializeSendsTheTestTransaction()
        Dim dropShip As New DropShipManager
        Assert.True(dropShip.Initialize())
        Assert.True(dropShip.IsInitialized)
        ' Any ConnectShip transaction line in the queue satisfies this check. Lines may be Nothing
        ' because the end of the redirected stream is also queued.
        Assert.Contains(mHosts.Output, Function(line) line IsNot Nothing AndAlso line.StartsWith("connectship: transaction"))
        Assert.True(dropShip.Test())
    End Sub

    <Fact>
    Public Sub CarrierIsDefinedOnlyForASeededCarrier()
        ' Connections pooled to an earlier class's SQL stand-in are gone with it.
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        ' The database is opened on the SQL host's catalogue before Initialize, and pooled
        ' connections were dropped just above.
        DBManager.GetInstance().OpenDatabase("Data Source=127.0.0.1;Initial Catalog=RFIDLive;User ID=outbound;Password=outbound", 30)
        Dim dropShip As New DropShipManager
        dropShip.Initialize()
        Assert.True(dropShip.CarrierIsDefined("0000200001"))
        Assert.False(dropShip.CarrierIsDefined("0000209999"))
    End Sub

End Class

''' <summary>
''' Because this class is in the same xUnit collection as DropShipTests, the two classes never run
''' in parallel.
''' </summary>
<Collection("sql")>
Public Class DropShipWithoutServerTests

    <Fact>
    Public Sub TestFailsWhenNoServerAnswers()
        ' The server setting is assigned here because the fixture that usually sets it belongs to
        ' another class.
        Global.Holders.SettingsModule.Settings.ProgisticsServer = "127.0.0.1"
        Dim dropShip As New DropShipManager
        dropShip.Initialize()
        Assert.False(dropShip.Test())
    End Sub

End Class
