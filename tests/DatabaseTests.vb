Imports System.IO
Imports RenleTro.RFID.EPCglobal
Imports Xunit

' DBManager and DBManager2 as the program calls them, against the SQL Server stand-in and the
' schema and seed data in src/Database.
<Collection("sql")>
Public Class DatabaseTests
    Implements IClassFixture(Of SqlHostFixture)

    Private Const RFIDLive As String = "Data Source=127.0.0.1;Initial Catalog=RFIDLive;User ID=outbound;Password=outbound"
    Private Const ADSIShipping As String = "Data Source=127.0.0.1;Initial Catalog=ADSIShipping;User ID=outbound;Password=outbound"
    Private ReadOnly mDb As DBManager = DBManager.GetInstance()

    Public Sub New(ByVal hosts As SqlHostFixture)
        ' Connections pooled to an earlier class's SQL stand-in are gone with it.
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        mDb.OpenDatabase(RFIDLive, 30)
        Assert.True(mDb.IsOpen)
    End Sub

    <Fact>
    Public Sub ProductIsFoundByItsGTIN14AndAnUnknownOneGivesNothing()
        Dim product = mDb.LookupProduct("00614141000029")
        Assert.Equal("100003", product.ProductId)
        Assert.Equal("High chair", product.Description)
        Assert.True(product.InvertLabel)
        Assert.Equal(2, product.CasePackQty)
        Assert.Null(mDb.LookupProduct("00614141999994"))
    End Sub

    <Fact>
    Public Sub ShippingCountIsInsertedFirstAndUpdatedAfter()
        Assert.Equal(0, mDb.LookupShippingStatus(7))
        mDb.UpdateShippingStatus(7, 12)
        Assert.Equal(12, mDb.LookupShippingStatus(7))
        mDb.UpdateShippingStatus(7, 13)
        Assert.Equal(13, mDb.LookupShippingStatus(7))
    End Sub

    <Fact>
    Public Sub TagStatusIsLoggedAndReadBack()
        Dim tag As New SGTIN96("3074257BF7194E4000001A85")
        Assert.Null(mDb.LookupTagStatus(tag))
        mDb.UpdateTagStatus(tag, "Reader O'Neil")
        Dim status = mDb.LookupTagStatus(tag)
        Assert.Equal("Reader O'Neil", status.ReaderId)
        Assert.InRange(status.TimeStamp, Date.Now.AddMinutes(-1), Date.Now.AddMinutes(1))
        mDb.UpdateTagStatus(tag, "Reader 2")
        Assert.Equal("Reader 2", mDb.LookupTagStatus(tag).ReaderId)
    End Sub

    <Fact>
    Public Sub DeclaredValueComesFromTheStoredProcedure()
        Dim value As Integer
        Assert.True(mDb.LookupDeclaredValue("0000100001", "100002", value))
        Assert.Equal(120, value)
    End Sub

    ' A batch id expands to its deliveries; the same lookup against a catalogue without the batch
    ' table reaches the Catch, is logged and returns False with no deliveries instead of throwing.
    <Fact>
    Public Sub BatchIdExpandsToItsDeliveriesAndAMissingTableIsLogged()
        Dim shipping = DBManager2.GetInstance()
        Dim docNums As List(Of String) = Nothing

        shipping.OpenDatabase(ADSIShipping, 30)
        Assert.True(shipping.LookupDeliveryBatch("BATCH01", docNums))
        Assert.Equal({"0080000001", "0080000002"}, docNums)
        Assert.False(shipping.LookupDeliveryBatch("BATCH99", docNums))

        shipping.OpenDatabase(RFIDLive, 30)
        Dim logFile = Path.Combine(AppStartup.gLogFolder, String.Format("Log_{0:yyyyMMdd}.txt", Date.Now))
        Dim before = If(File.Exists(logFile), File.ReadAllLines(logFile).Length, 0)
        Assert.False(shipping.LookupDeliveryBatch("BATCH01", docNums))
        Assert.Empty(docNums)
        Assert.Contains(File.ReadAllLines(logFile).Skip(before), Function(l) l.Contains("DBManager2.LookupBatch") AndAlso l.Contains("no such table"))
        shipping.CloseDatabase()
    End Sub

End Class
