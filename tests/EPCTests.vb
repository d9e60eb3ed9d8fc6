Imports Outbound_Verify
Imports RenleTro.GS1
Imports RenleTro.RFID.EPCglobal
Imports Xunit

' Expected values are the GS1 EPC Tag Data Standard's own examples.
Public Class EPCTests

    ''' <summary>
    ''' Builds the chain of order, line item and package that PackageDetail needs, with the GTIN and
    ''' carton SSCC the test gives.
    ''' </summary>
    Private Shared Function NewPackage(ByVal GTIN14 As String, ByVal SSCC As SSCC96) As DataTypes.PackageDetail
        Dim Order As New DataTypes.OrderDetail(New DataTypes.DeliveryDocument("80001234"))
        Dim LineItem As New DataTypes.LineItemDetail(Order, New DataTypes.DeliveryItem, 1, New GTIN(GTIN14, 1, False), True, False)
        Return New DataTypes.PackageDetail(LineItem, 1, 1, SSCC)
    End Function

    <Fact>
    Public Sub PackageTagEncodesToReaderHexAndParsesBack()
        Dim Carton As New SSCC96(3, 5, 614141UL, 6789UL)
        Dim Package = NewPackage("80614141123458", Carton)

        ' The SGTIN combines the GTIN with the carton. For GTIN 80614141123458, the prefix 0614141
        ' stays, indicator digit 8 goes before item reference 12345 to make 812345, and the
        ' carton's serial 6789 becomes the tag serial.
        Package.AutoCreateSGTIN96()

        ' The hex form is what the reader reports, 24 digits for 96 bits.
        Assert.Equal("3074257BF7194E4000001A85", Package.SGTIN96Value.GetHexString())
        Assert.Equal("urn:epc:tag:sgtin-96:3.0614141.812345.6789", Package.SGTIN96Value.GetEncodingString())
        ' Parsing that hex string must give back an equal GTIN and an equal tag, so encoding and
        ' decoding round-trip.
        Dim Read As New SGTIN96("3074257BF7194E4000001A85")
        Assert.Equal("80614141123458", Read.GTINValue.Data)
        Assert.True(Read.GTINValue.Equals(Package.GTINValue))
        Assert.True(Read.Equals(Package.SGTIN96Value))
        Assert.Equal("urn:epc:tag:sgtin-96:3.0614141.812345.6789", Read.GetEncodingString())
    End Sub

    <Fact>
    Public Sub CartonSSCCEncodesToReaderHexAndLabelDigits()
        ' Serial reference 1234567890 carries extension digit 1 and then 234567890. The label
        ' digits are 1, prefix 0614141, 234567890 and check digit 8, which gives
        ' 106141412345678908.
        Dim Carton As New SSCC96(3, 5, 614141UL, 1234567890UL)

        Assert.Equal("3174257BF4499602D2000000", Carton.GetHexString())
        Assert.Equal("urn:epc:tag:sscc-96:3.0614141.1234567890", Carton.GetEncodingString())
        ' The serial reference keeps its extension digit, so it reads back as the full 1234567890.
        Assert.Equal(1234567890UL, Carton.SerialReference)
        Dim Label = Carton.SSCCValue
        Assert.Equal("(00)106141412345678908", Label.GS1String())
        Assert.Equal("106141412345678908", Label.ExtensionDigit & Label.CompanyPrefix & Label.SerialNumber)
    End Sub

    <Fact>
    Public Sub TagThatIsNotAnSGTIN96IsRefused()
        ' ShippingManager.ParseEpc and RFIDTag turn the constructor's exception into a refusal.
        Assert.ThrowsAny(Of ArgumentException)(Function() New SGTIN96("3174257BF4499602D2000000"))
        ' This tag has 22 hex digits, two fewer than 96 bits need.
        Assert.ThrowsAny(Of ArgumentException)(Function() New SGTIN96("3074257BF7194E4000001A"))
        ' It differs from the valid SGTIN-96 above only in its fourth hex digit.
        Assert.ThrowsAny(Of ArgumentException)(Function() New SGTIN96("307E257BF7194E4000001A85"))
        ' It has the right length, but one hex digit is replaced by a space.
        Assert.ThrowsAny(Of ArgumentException)(Function() New SGTIN96("3074257BF7194E40000 1A85"))
    End Sub

End Class
