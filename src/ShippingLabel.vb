' Turns a ZPL label template with [[name]] placeholders into a composite format string, then fills
' it from a PackageDetail to produce the printer commands for one carton label.
' SetShippingLabelTemplate, called by both constructors, rewrites each known placeholder as a
' numbered {n} item and stores the result in _LabelFormat. The two build methods then pass package
' fields to String.Format in that same index order. Each build writes the finished label to
' LabelTest.txt, or the exception to LabelErrors.txt, and returns Nothing on failure.
Imports Outbound_Verify.DataTypes
Imports RenleTro
Imports RenleTro.GS1
Imports System.IO

Public Class ShippingLabel

#Region " Variables "

    ''' <summary>
    ''' Holds the template after placeholder conversion, not a filled label; both constructors set
    ''' it before any build method can run.
    ''' </summary>
    Private _LabelFormat As String = "" ' Final Printer Format

    ''' <summary>
    ''' ZPL for the ship-from and ship-to block, a routing barcode, order data, a UPC barcode and an
    ''' SSCC barcode. Its highest placeholder is [[SSCC96.GS1128BarcodeText]], index 28, so it works
    ''' with BuildShippingLabelFormat, which supplies exactly 29 arguments. [[Delivery.ShipTo.Zip]]
    ''' appears twice, and both occurrences become {8}.
    ''' </summary>
    Public Const DEFAULT_TEMPLATE As String = "^XA" & vbCrLf & _
        "^FX --- Label Init --- ^FS" & vbCrLf & _
        "^SXK,A,Y,Y" & vbCrLf & _
        "^PON" & vbCrLf & _
        "^LH0,0" & vbCrLf & _
        "^CF0N,28,28" & vbCrLf & _
        "^FX --- From Address (Wrap in Field Block?) --- ^FS" & vbCrLf & _
        "^FT20,57^A0N,20,20^FDFROM:^FS" & vbCrLf & _
        "^FT20,78^A0N,20,20^FDSample Juvenile Products, USA^FS" & vbCrLf & _
        "^FT20,99^A0N,20,20^FD100 Example Blvd^FS" & vbCrLf & _
        "^FT20,120^A0N,20,20^FDSpringfield, ST 00000^FS" & vbCrLf & _
        "^FX --- To Address (Wrap in Field Block?) --- ^FS" & vbCrLf & _
        "^FT280,47^FD[[Delivery.ShipTo.Name]]^FS" & vbCrLf & _
        "^FT280,81^FD[[Delivery.ShipTo.Address]]^FS" & vbCrLf & _
        "^FT280,115^FD[[Delivery.ShipTo.City]], [[Delivery.ShipTo.State]] [[Delivery.ShipTo.Zip]]^FS" & vbCrLf & _
        "^FX --- Ship To Postal Routing Barcode --- ^FS" & vbCrLf & _
        "^FX --- Appliation Identifier '420' (USPS Compliant) --- ^FS" & vbCrLf & _
        "^BY4,3,90" & vbCrLf & _
        "^FT170,230" & vbCrLf & _
        "^BCN,90,Y,N,,D" & vbCrLf & _
        "^FD(420) [[Delivery.ShipTo.Zip]]^FS" & vbCrLf & _
        "^FX --- Horizontal Line --- ^FS" & vbCrLf & _
        "^FO0,315^GB800,0,8^FS" & vbCrLf & _
        "^FX --- Section 2 Data --- ^FS" & vbCrLf & _
        "^FT20,375^FDCarrier:^FS" & vbCrLf & _
        "^FT150,375^FD[[Delivery.Carrier.Name]]^FS" & vbCrLf & _
        "^FT20,425^FDBOL:^FS" & vbCrLf & _
        "^FT150,425^FD[[DocNum]]^FS" & vbCrLf & _
        "^FT20,475^FDLOAD#^FS" & vbCrLf & _
        "^FT150,475^FD[[DelItem.LoadNumber]]^FS" & vbCrLf & _
        "^FT57,530^A0N,23,24^FDDC^FS" & vbCrLf & _
        "^FT57,565^FD[[Delivery.ShipTo.DC]]^FS" & vbCrLf & _
        "^FT199,530^A0N,23,24^FDTYPE^FS" & vbCrLf & _
        "^FT199,565^FD[[Delivery.Type]]^FS" & vbCrLf & _
        "^FT353,530^A0N,23,24^FDDEPT^FS" & vbCrLf & _
        "^FT353,565^FD[[DelItem.Dept]]^FS" & vbCrLf & _
        "^FT503,530^A0N,23,24^FDORDER#^FS" & vbCrLf & _
        "^FT503,565^FD[[DelItem.CPO]]^FS" & vbCrLf & _
        "^FT20,625^FDWMIT:^FS" & vbCrLf & _
        "^FT150,625^FD[[DelItem.SKU]]^FS" & vbCrLf & _
        "^FX --- Horizontal Line --- ^FS" & vbCrLf & _
        "^FO0,675^GB800,0,8^FS" & vbCrLf & _
        "^FX --- Section 3 Data --- ^FS" & vbCrLf & _
        "^FT20,735^FDP/N:^FS" & vbCrLf & _
        "^FT150,735^FD[[DelItem.ProductId]]^FS" & vbCrLf & _
        "^FT50,785^FD[[DelItem.Description]]^FS" & vbCrLf & _
        "^FT20,835^FDOrder#^FS" & vbCrLf & _
        "^FT150,835^FD[[DelItem.PO]]^FS" & vbCrLf & _
        "^FX --- Seciont 3 UPC" & vbTab & "--- ^FS" & vbCrLf & _
        "^BY2,3,128" & vbCrLf & _
        "^FT550,830" & vbCrLf & _
        "^BUN,128,Y,N" & vbCrLf & _
        "^FD[[DelItem.UPC]]^FS" & vbCrLf & _
        "^FX --- Horizontal Line --- ^FS" & vbCrLf & _
        "^FO0,880^GB800,0,8^FS" & vbCrLf & _
        "^FX --- Code 128 Barcode ---^FS" & vbCrLf & _
        "^FX --- Application Identifier '00' (SSCC) --- ^FS" & vbCrLf & _
        "^BY3,3,160" & vbCrLf & _
        "^FT20,1090" & vbCrLf & _
        "^BCN,160,Y,N,,D" & vbCrLf & _
        "^FD[[SSCC96.GS1128BarcodeText]]^FS" & vbCrLf & _
        "^FX --- Carton Number --- ^FS" & vbCrLf & _
        "^FT600,950^FDCarton:^FS" & vbCrLf & _
        "^FT610,990^FD[[CartonNumber]]^FS" & vbCrLf & _
        "^XZ"

#End Region ' Variables

#Region " Properties "

    ''' <summary>
    ''' Exposes the converted template with its {n} items, not the text of any built label.
    ''' </summary>
    Public ReadOnly Property LabelFormat() As String
        Get
            Return _LabelFormat
        End Get
    End Property

#End Region ' Properties

#Region " Constructors "

    ''' <summary>
    ''' Starts from DEFAULT_TEMPLATE, so a build can run without supplying a template first.
    ''' </summary>
    Public Sub New()

        ' Pre-load the label with the default template:
        SetShippingLabelTemplate(DEFAULT_TEMPLATE)

    End Sub

    ''' <summary>
    ''' The caller's template goes through the same placeholder conversion as the default.
    ''' </summary>
    Public Sub New(ByVal Template As String)
        SetShippingLabelTemplate(Template)
    End Sub

#End Region ' Constructors

#Region " Subroutines and functions "

    ''' <summary>
    ''' Fills format items 0 to 28 and returns the label as ASCII bytes for the printer. A template
    ''' that uses [[YUE2Line]] or [[YUE3Line]] ({29} or {30}) has no matching argument here, so
    ''' String.Format throws and the method returns Nothing.
    ''' </summary>
    Public Function BuildShippingLabelFormat(ByVal Pkg As PackageDetail) As Byte()
        Try

            ' Becomes argument 27, filling [[GTIN14Default]].
            Dim GTIN14Default As String = Pkg.SGTIN96Value.GetEncodingString()
            Dim sscc96 As SSCC = Pkg.SSCC96Value.SSCCValue
            ' The three SSCC parts are joined without separators after the "(00) " prefix. For
            ' example, extension 3, prefix 1234567 and serial 000000001 give (00)
            ' 31234567000000001. This is argument 28, which the default template's bottom barcode
            ' uses.
            Dim sscc96default As String = String.Format("(00) {0}{1}{2}", sscc96.ExtensionDigit, sscc96.CompanyPrefix, sscc96.SerialNumber)

            Dim LabelFormat As String

            ' Argument i fills {i}, so this list must keep the order of the Ident array in
            ' SetShippingLabelTemplate. ^ and ~ begin ZPL commands, so every string field has them
            ' replaced with spaces to keep data from being read as commands. A Nothing field makes
            ' Replace throw, and a literal { or } in the template makes String.Format throw; both
            ' cases land in the Catch.
            LabelFormat = String.Format(Me._LabelFormat, _
                Pkg.DelDoc.DocNum.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.ShipTo.Name.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.Name2.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.ShipTo.Address.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.Address2.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.Address3.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.ShipTo.City.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.State.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.Zip.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.ShipTo.DC.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.Carrier.Name.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.Type.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.LineItem.DelItem.Id.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.ProductId.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.Description.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.LineItem.DelItem.LoadNumber.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.Dept.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.CPO.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.LineItem.DelItem.SKU.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.PO.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.PODate.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.LineItem.DelItem.EAN.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.GTIN14.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.UPC.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DeliveryCartonNum, Pkg.LineItem.DelItem.CasePackQty, Pkg.LineItem.DelItem.BillOfLadingNum.Replace("^"c, " "c).Replace("~"c, " "c), _
                GTIN14Default, sscc96default)

            ' The relative path resolves against the process working directory. The file is
            ' overwritten on every call, so it holds only the latest label.
            Dim sw As StreamWriter = New StreamWriter("LabelTest.txt")

            sw.Write(String.Format("{0} [Attempting to build a label format:---]" & vbCrLf & "{1}" & vbCrLf, DateTime.Now.ToString(), LabelFormat))

            sw.Flush()
            sw.Close()

            ' Encoding.ASCII turns each non-ASCII character, such as an accented letter in a name,
            ' into "?".
            Return System.Text.Encoding.ASCII.GetBytes(LabelFormat)

        Catch ex As Exception
            ' Like the success log, this file is overwritten and keeps only the most recent error.
            Dim sw As StreamWriter = New StreamWriter("LabelErrors.txt")

            sw.Write(String.Format("{0} [ERROR: Could not build a label format:---]" & vbCrLf & "{1}" & vbCrLf, DateTime.Now.ToString(), _
                Outbound_Verify.Util.ExceptionMessage(ex)))

            sw.Flush()
            sw.Close()
        End Try

        ' Reached only after an exception, because the Try block returns on success. Callers must
        ' check for Nothing.
        Return Nothing

    End Function

    ''' <summary>
    ''' Performs the same fill as BuildShippingLabelFormat but supplies all 31 arguments, including
    ''' the two YUE lines. It returns the text itself, so non-ASCII characters are not converted.
    ''' </summary>
    Public Function BuildShippingLabelFormatAsString(ByVal Pkg As PackageDetail) As String
        Try

            Dim GTIN14Default As String = Pkg.SGTIN96Value.GetEncodingString()
            Dim SSCC96 As SSCC = Pkg.SSCC96Value.SSCCValue
            Dim SSCC96Default As String = String.Format("(00) {0}{1}{2}", SSCC96.ExtensionDigit, SSCC96.CompanyPrefix, SSCC96.SerialNumber)
            Dim LabelFormat As String

            ' The first 29 arguments match BuildShippingLabelFormat. The last two fill {29} and
            ' {30}.
            LabelFormat = String.Format(Me._LabelFormat, _
                Pkg.DelDoc.DocNum.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.ShipTo.Name.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.Name2.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.ShipTo.Address.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.Address2.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.Address3.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.ShipTo.City.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.State.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.ShipTo.Zip.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.ShipTo.DC.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.Carrier.Name.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DelDoc.Delivery.Type.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.LineItem.DelItem.Id.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.ProductId.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.Description.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.LineItem.DelItem.LoadNumber.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.Dept.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.CPO.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.LineItem.DelItem.SKU.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.PO.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.DelItem.PODate.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.LineItem.DelItem.EAN.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.GTIN14.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.LineItem.UPC.Replace("^"c, " "c).Replace("~"c, " "c), _
                Pkg.DeliveryCartonNum, Pkg.LineItem.DelItem.CasePackQty, Pkg.LineItem.DelItem.BillOfLadingNum.Replace("^"c, " "c).Replace("~"c, " "c), _
                GTIN14Default, SSCC96Default, _
                Pkg.DelDoc.Delivery.YUE2Line.Replace("^"c, " "c).Replace("~"c, " "c), Pkg.DelDoc.Delivery.YUE3Line.Replace("^"c, " "c).Replace("~"c, " "c))

            ' Shares LabelTest.txt with BuildShippingLabelFormat, so only the most recent build of
            ' either kind is kept.
            Dim sw As StreamWriter = New StreamWriter("LabelTest.txt")

            sw.Write(String.Format("{0} [Attempting to build a label format as a string:---]" & vbCrLf & "{1}" & vbCrLf, DateTime.Now.ToString(), LabelFormat))

            sw.Flush()
            sw.Close()

            Return LabelFormat

        Catch ex As Exception
            Dim sw As StreamWriter = New StreamWriter("LabelErrors.txt")

            sw.Write(String.Format("{0} [ERROR: Could not build a label format as a string:---]" & vbCrLf & "{1}" & vbCrLf, DateTime.Now.ToString(), _
                Outbound_Verify.Util.ExceptionMessage(ex)))

            sw.Flush()
            sw.Close()
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Converts a template into the stored format string. Each placeholder is matched in full,
    ''' brackets included, so [[Delivery.ShipTo.Name]] never matches inside
    ''' [[Delivery.ShipTo.Name2]]. Any [[...]] token not in the list stays in the template as plain
    ''' text.
    ''' </summary>
    Public Function SetShippingLabelTemplate(ByVal Template As String, Optional ByRef ErrMsg As String = Nothing) As Boolean

        ' Each entry's position in this array is its format index, and both build methods pass
        ' their arguments in exactly this order. Adding or reordering an entry needs the same
        ' change in both argument lists.
        Dim Ident() As String = {"[[DocNum]]", _
                                 "[[Delivery.ShipTo.Name]]", "[[Delivery.ShipTo.Name2]]", _
                                 "[[Delivery.ShipTo.Address]]", "[[Delivery.ShipTo.Address2]]", "[[Delivery.ShipTo.Address3]]", _
                                 "[[Delivery.ShipTo.City]]", "[[Delivery.ShipTo.State]]", "[[Delivery.ShipTo.Zip]]", _
                                 "[[Delivery.ShipTo.DC]]", _
                                 "[[Delivery.Carrier.Name]]", _
                                 "[[Delivery.Type]]", _
                                 "[[DelItem.Id]]", "[[DelItem.ProductId]]", "[[DelItem.Description]]", _
                                 "[[DelItem.LoadNumber]]", "[[DelItem.Dept]]", "[[DelItem.CPO]]", _
                                 "[[DelItem.SKU]]", "[[DelItem.PO]]", "[[DelItem.PODate]]", _
                                 "[[DelItem.EAN]]", "[[DelItem.GTIN14]]", "[[DelItem.UPC]]", _
                                 "[[CartonNumber]]", "[[QuantityPerCarton]]", "[[BillOfLading]]", _
                                 "[[GTIN14Default]]", "[[SSCC96.GS1128BarcodeText]]", _
                                 "[[YUE2Line]]", "[[YUE3Line]]"}

        ' Quote characters are swapped for these markers before conversion. The shown code never
        ' turns the markers back, so they remain in _LabelFormat and in every label built from it.
        Const _2line_quote_replacement As String = ".1.2."
        Const _3line_quote_replacement As String = ".1.3."

        ' Escape quotes:
        Template = Template.Replace("""", _2line_quote_replacement)
        ' Quotes are escaped before the loop runs, which inserts each index as a {n} format item.
        Template = Template.Replace("'", _3line_quote_replacement)

        Dim i, j As Integer
        Dim s, p As String

        For i = 0 To Ident.Length - 1

            p = Ident(i)                                                    ' [[ident]]
            ' Example: index 8 gives {8}.
            s = "{" & i & "}"

            Do
                ' The match ignores case, so [[delivery.shipto.zip]] also matches. Each pass
                ' replaces the first remaining occurrence, and the loop always ends because the
                ' inserted {i} contains no "[[".
                j = Template.IndexOf(p, StringComparison.CurrentCultureIgnoreCase)

                If Not j = -1 Then
                    Template = Template.Remove(j, p.Length)
                    Template = Template.Insert(j, s)
                End If

            Loop While Not j = -1

        Next

        ' Replaces any previous template, and every later build uses this one.
        Me._LabelFormat = Template

    End Function

#End Region ' Subroutines and functions

End Class
