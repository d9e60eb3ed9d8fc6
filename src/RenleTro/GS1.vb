Imports System.Text.RegularExpressions

' GS1 identification keys, after the GS1 General Specifications.
Namespace Global.RenleTro.GS1

    ''' <summary>
    ''' A Global Trade Item Number held as a GTIN-14 with its check digit.
    ''' </summary>
    Public Class GTIN

        Private ReadOnly mData As String

        ''' <summary>
        ''' Value is a GTIN of up to 14 digits. When CheckDigitMissing is False its last digit is
        ''' the check digit, which is computed anew. A value shorter than a GTIN-14 gets Indicator
        ''' as its indicator digit, so a UPC or EAN with indicator 1 gives the GTIN-14 of its case.
        ''' </summary>
        Public Sub New(ByVal Value As String, ByVal Indicator As Integer, ByVal CheckDigitMissing As Boolean)
            If Value Is Nothing OrElse Not Regex.IsMatch(Value, "^[0-9]+$") Then
                Throw New ArgumentException("A GTIN holds digits only: " & Value)
            End If
            Dim Body As String = If(CheckDigitMissing, Value, Value.Substring(0, Value.Length - 1))
            If Body.Length > 13 Then Throw New ArgumentException("A GTIN has at most 14 digits: " & Value)
            If Body.Length < 13 Then Body = CStr(Indicator) & Body.PadLeft(12, "0"c)
            mData = Body & CheckDigit(Body)
        End Sub

        ''' <summary>
        ''' The GTIN-14, check digit included.
        ''' </summary>
        Public ReadOnly Property Data As String
            Get
                Return mData
            End Get
        End Property

        ''' <summary>
        ''' The GS1 check digit of the digits given: weights 3 and 1 from the right, then the step
        ''' up to the next multiple of ten.
        ''' </summary>
        Friend Shared Function CheckDigit(ByVal Digits As String) As String
            Dim Sum As Integer = 0
            For i As Integer = 0 To Digits.Length - 1
                Sum += (AscW(Digits(Digits.Length - 1 - i)) - AscW("0"c)) * If(i Mod 2 = 0, 3, 1)
            Next
            Return CStr((10 - Sum Mod 10) Mod 10)
        End Function

        Public Overrides Function ToString() As String
            Return mData
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim Other As GTIN = TryCast(obj, GTIN)
            Return Other IsNot Nothing AndAlso Other.mData = mData
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mData.GetHashCode()
        End Function

    End Class

    ''' <summary>
    ''' A Serial Shipping Container Code: extension digit, company prefix, serial and check digit.
    ''' </summary>
    Public Class SSCC

        Private ReadOnly mExtensionDigit As String
        Private ReadOnly mCompanyPrefix As String
        Private ReadOnly mSerial As String

        ''' <summary>
        ''' The three parts are the digits of the SSCC-18 before its check digit; together they
        ''' hold 17 digits.
        ''' </summary>
        Friend Sub New(ByVal ExtensionDigit As String, ByVal CompanyPrefix As String, ByVal Serial As String)
            mExtensionDigit = ExtensionDigit
            mCompanyPrefix = CompanyPrefix
            mSerial = Serial
        End Sub

        Public ReadOnly Property ExtensionDigit As String
            Get
                Return mExtensionDigit
            End Get
        End Property

        Public ReadOnly Property CompanyPrefix As String
            Get
                Return mCompanyPrefix
            End Get
        End Property

        ''' <summary>
        ''' The serial digits followed by the SSCC's check digit, so that extension digit, company
        ''' prefix and serial number written one after another give the whole SSCC-18.
        ''' </summary>
        Public ReadOnly Property SerialNumber As String
            Get
                Return mSerial & GTIN.CheckDigit(mExtensionDigit & mCompanyPrefix & mSerial)
            End Get
        End Property

        ''' <summary>
        ''' The GS1 element string: application identifier (00) and the SSCC-18.
        ''' </summary>
        Public Function GS1String() As String
            Return "(00)" & mExtensionDigit & mCompanyPrefix & SerialNumber
        End Function

    End Class

End Namespace
