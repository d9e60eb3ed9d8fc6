Imports System.Text
Imports RenleTro.GS1

' 96-bit EPC binary encodings, after the GS1 EPC Tag Data Standard.
Namespace Global.RenleTro.RFID.EPCglobal

    ''' <summary>
    ''' The common part of the 96-bit encodings: the tag's bits, written and read field by field.
    ''' </summary>
    Public MustInherit Class EPCAbstract

        Protected Const TagBits As Integer = 96

        ''' <summary>Company prefix bits and digits by partition value 0 to 6.</summary>
        Protected Shared ReadOnly CompanyPrefixBits As Integer() = {40, 37, 34, 30, 27, 24, 20}
        Protected Shared ReadOnly CompanyPrefixDigits As Integer() = {12, 11, 10, 9, 8, 7, 6}

        ' The bits as a text of "0" and "1", most significant first.
        Private ReadOnly mBits As New StringBuilder(TagBits)

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Reads the 24 hex digits of a tag; the header must be the encoding's own.
        ''' </summary>
        Protected Sub New(ByVal HexTag As String, ByVal Header As Byte, ByVal SchemeName As String)
            If HexTag Is Nothing OrElse HexTag.Length <> TagBits \ 4 Then
                Throw New ArgumentException(String.Format("{0} is not a 96-bit EPC.", HexTag))
            End If
            For Each c As Char In HexTag
                If Uri.IsHexDigit(c) = False Then Throw New ArgumentException(String.Format("{0} is not a hex EPC.", HexTag))
                mBits.Append(Convert.ToString(Convert.ToInt32(c.ToString(), 16), 2).PadLeft(4, "0"c))
            Next
            If ReadField(0, 8) <> Header Then
                Throw New ArgumentException(String.Format("{0} is not an {1} tag.", HexTag, SchemeName))
            End If
        End Sub

        Protected Sub AppendField(ByVal Value As ULong, ByVal Width As Integer)
            If Width < 64 AndAlso Value >> Width <> 0 Then
                Throw New ArgumentOutOfRangeException("Value", Value, String.Format("The value does not fit in {0} bits.", Width))
            End If
            mBits.Append(Convert.ToString(CLng(Value), 2).PadLeft(Width, "0"c))
        End Sub

        Protected Function ReadField(ByVal Start As Integer, ByVal Width As Integer) As ULong
            Return Convert.ToUInt64(mBits.ToString(Start, Width), 2)
        End Function

        Protected Shared Function PartitionOf(ByVal CompanyPrefixLength As Integer) As Byte
            Dim Partition As Integer = Array.IndexOf(CompanyPrefixDigits, CompanyPrefixLength)
            If Partition < 0 Then Throw New ArgumentOutOfRangeException("CompanyPrefixLength", CompanyPrefixLength, "A company prefix has 6 to 12 digits.")
            Return CByte(Partition)
        End Function

        Protected Shared Sub CheckPartition(ByVal Partition As Byte)
            If Partition > 6 Then Throw New ArgumentOutOfRangeException("Partition", Partition, "The partition value is 0 to 6.")
        End Sub

        Protected Shared Sub CheckDigits(ByVal Value As ULong, ByVal Digits As Integer, ByVal Name As String)
            If Value.ToString().Length > Digits Then
                Throw New ArgumentOutOfRangeException(Name, Value, String.Format("{0} has at most {1} digits.", Name, Digits))
            End If
        End Sub

        ''' <summary>
        ''' The tag's 96 bits as 24 upper-case hex digits, as a reader reports them.
        ''' </summary>
        Public Function GetHexString() As String
            Dim Hex As New StringBuilder(TagBits \ 4)
            For i As Integer = 0 To TagBits - 1 Step 4
                Hex.Append(Convert.ToInt32(mBits.ToString(i, 4), 2).ToString("X"))
            Next
            Return Hex.ToString()
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return obj IsNot Nothing AndAlso obj.GetType() Is Me.GetType() AndAlso
                   DirectCast(obj, EPCAbstract).mBits.ToString() = mBits.ToString()
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mBits.ToString().GetHashCode()
        End Function

    End Class

    ''' <summary>
    ''' SGTIN-96: header 0x30, filter, partition, company prefix, indicator digit and item reference,
    ''' 38-bit serial.
    ''' </summary>
    Public Class SGTIN96
        Inherits EPCAbstract

        Public Const Header As Byte = &H30

        Private ReadOnly mFilter As Byte
        Private ReadOnly mCompanyPrefixLength As Integer
        Private ReadOnly mGTIN As GTIN
        Private ReadOnly mSerial As ULong

        ''' <summary>
        ''' Encodes a GTIN and serial. The company prefix takes as many digits of the GTIN as the
        ''' program's company prefix has (DataTypes.PelvaTixEPCCompanyPrefixLength), which sets
        ''' the partition.
        ''' </summary>
        Public Sub New(ByVal Filter As Byte, ByVal GTINValue As GTIN, ByVal Serial As ULong)
            mFilter = Filter
            mCompanyPrefixLength = Global.Outbound_Verify.DataTypes.PelvaTixEPCCompanyPrefixLength
            mGTIN = GTINValue
            mSerial = Serial
            Dim Partition As Byte = PartitionOf(mCompanyPrefixLength)
            AppendField(Header, 8)
            AppendField(Filter, 3)
            AppendField(Partition, 3)
            AppendField(ULong.Parse(CompanyPrefix), CompanyPrefixBits(Partition))
            AppendField(ULong.Parse(ItemReference), 44 - CompanyPrefixBits(Partition))
            AppendField(Serial, 38)
        End Sub

        ''' <summary>
        ''' Parses the 24 hex digits of a tag. Throws ArgumentException when they are not an
        ''' SGTIN-96.
        ''' </summary>
        Public Sub New(ByVal HexTag As String)
            MyBase.New(HexTag, Header, "SGTIN-96")
            mFilter = CByte(ReadField(8, 3))
            Dim Partition As Byte = CByte(ReadField(11, 3))
            CheckPartition(Partition)
            mCompanyPrefixLength = CompanyPrefixDigits(Partition)
            Dim Prefix As String = ReadField(14, CompanyPrefixBits(Partition)).ToString().PadLeft(mCompanyPrefixLength, "0"c)
            Dim Item As String = ReadField(14 + CompanyPrefixBits(Partition), 44 - CompanyPrefixBits(Partition)).ToString().PadLeft(13 - mCompanyPrefixLength, "0"c)
            If Prefix.Length + Item.Length <> 13 Then Throw New ArgumentException(String.Format("{0} is not a valid SGTIN-96.", HexTag))
            mGTIN = New GTIN(Item.Substring(0, 1) & Prefix & Item.Substring(1), 0, True)
            mSerial = ReadField(58, 38)
        End Sub

        Private ReadOnly Property CompanyPrefix As String
            Get
                Return mGTIN.Data.Substring(1, mCompanyPrefixLength)
            End Get
        End Property

        ''' <summary>The indicator digit followed by the item reference.</summary>
        Private ReadOnly Property ItemReference As String
            Get
                Return mGTIN.Data.Substring(0, 1) & mGTIN.Data.Substring(1 + mCompanyPrefixLength, 12 - mCompanyPrefixLength)
            End Get
        End Property

        Public ReadOnly Property GTINValue As GTIN
            Get
                Return mGTIN
            End Get
        End Property

        ''' <summary>
        ''' The EPC tag URI: urn:epc:tag:sgtin-96:filter.company prefix.item reference.serial
        ''' </summary>
        Public Function GetEncodingString() As String
            Return String.Format("urn:epc:tag:sgtin-96:{0}.{1}.{2}.{3}", mFilter, CompanyPrefix, ItemReference, mSerial)
        End Function

        ''' <summary>
        ''' The UPC of the item, as the line items give it (DataTypes.GetUPCFromGTIN14).
        ''' </summary>
        Public Function GetUPCString() As String
            Return Global.Outbound_Verify.DataTypes.GetUPCFromGTIN14(mGTIN.Data, Global.Outbound_Verify.DataTypes.LineItemGTINStartIndex, Global.Outbound_Verify.DataTypes.LineItemGTINLength)
        End Function

    End Class

    ''' <summary>
    ''' SSCC-96: header 0x31, filter, partition, company prefix, serial reference, 24 unused bits.
    ''' </summary>
    Public Class SSCC96
        Inherits EPCAbstract

        Public Const Header As Byte = &H31

        Private ReadOnly mFilter As Byte
        Private ReadOnly mCompanyPrefix As String
        Private ReadOnly mSerialReference As String

        ''' <summary>
        ''' The serial reference holds the extension digit first, then the serial; it has
        ''' 17 digits less the company prefix's.
        ''' </summary>
        Public Sub New(ByVal Filter As Byte, ByVal Partition As Byte, ByVal CompanyPrefix As ULong, ByVal SerialReference As ULong)
            CheckPartition(Partition)
            CheckDigits(CompanyPrefix, CompanyPrefixDigits(Partition), "CompanyPrefix")
            CheckDigits(SerialReference, 17 - CompanyPrefixDigits(Partition), "SerialReference")
            mFilter = Filter
            mCompanyPrefix = CompanyPrefix.ToString().PadLeft(CompanyPrefixDigits(Partition), "0"c)
            mSerialReference = SerialReference.ToString().PadLeft(17 - CompanyPrefixDigits(Partition), "0"c)
            AppendField(Header, 8)
            AppendField(Filter, 3)
            AppendField(Partition, 3)
            AppendField(CompanyPrefix, CompanyPrefixBits(Partition))
            AppendField(SerialReference, 58 - CompanyPrefixBits(Partition))
            AppendField(0, 24)
        End Sub

        Public ReadOnly Property SerialReference As ULong
            Get
                Return ULong.Parse(mSerialReference)
            End Get
        End Property

        Public ReadOnly Property SSCCValue As SSCC
            Get
                Return New SSCC(mSerialReference.Substring(0, 1), mCompanyPrefix, mSerialReference.Substring(1))
            End Get
        End Property

        ''' <summary>
        ''' The EPC tag URI: urn:epc:tag:sscc-96:filter.company prefix.serial reference
        ''' </summary>
        Public Function GetEncodingString() As String
            Return String.Format("urn:epc:tag:sscc-96:{0}.{1}.{2}", mFilter, mCompanyPrefix, mSerialReference)
        End Function

    End Class

End Namespace
