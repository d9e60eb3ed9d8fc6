''' <summary>
''' Builds printer label data for one package from a text template that has named placeholders. Both
''' constructors pass a template to SetPackingLabelTemplate, which escapes backslashes and double
''' quotes, swaps each known token name for a numbered marker, and stores the result in myFormat.
''' BuildPackingLabelFormat then passes myFormat to String.Format with package values in the same
''' index order as the token list, and returns the text as ASCII bytes. myFormat is the only state
''' shared between the two steps, and the constructors ensure it is set before any label is built.
''' </summary>
Public Class PackingLabel

    ''' <summary>
    ''' Label command text that opens with ^XA and closes with ^XZ, where ^FT/^FO set a field
    ''' position and ^FD...^FS hold the printed text. Placeholders are written as [[NAME]], using
    ''' the names in SetPackingLabelTemplate's token list.
    ''' </summary>
    Public Const DEFAULT_TEMPLATE As String = "^XA" & vbCrLf & _
                "^MMT" & vbCrLf & _
                "^PW1200" & vbCrLf & _
                "^LL1800" & vbCrLf & _
                "^LS0" & vbCrLf & _
                "^FT40,400" & vbCrLf & _
                "^A0N,30,28^FH\^FDSample Products Co.^FS" & vbCrLf & _
                "^FT40,440" & vbCrLf & _
                "^A0N,30,28^FH\^FD100 Example Way^FS" & vbCrLf & _
                "^FT40,480^A0N,30,28^FH\^FDAnytown, ST  00000^FS" & vbCrLf & _
                "^FT40,550" & vbCrLf & _
                "^A0N,30,28^FH\^FDS  [[SOLDTO.NAME]]^FS" & vbCrLf & _
                "^FT40,590" & vbCrLf & _
                "^A0N,30,28^FH\^FDO  [[SOLDTO.ADDRESS]]^FS" & vbCrLf & _
                "^FT40,630" & vbCrLf & _
                "^A0N,30,28^FH\^FDL  [[SOLDTO.CITYSTATEZIP]]^FS" & vbCrLf & _
                "^FT40,670" & vbCrLf & _
                "^A0N,30,28^FH\^FDD  [[SOLDTO.COUNTRY]]^FS" & vbCrLf & _
                "^FT40,740" & vbCrLf & _
                "^A0N,30,28^FH\^FDT^FS" & vbCrLf & _
                "^FT40,780" & vbCrLf & _
                "^A0N,30,28^FH\^FDO^FS" & vbCrLf & _
                "^FT500,550" & vbCrLf & _
                "^A0N,30,28^FH\^FDS  [[SHIPTO.NAME]]^FS" & vbCrLf & _
                "^FT500,590" & vbCrLf & _
                "^A0N,30,28^FH\^FDH  [[SHIPTO.ADDRESS]]^FS" & vbCrLf & _
                "^FT500,630" & vbCrLf & _
                "^A0N,30,28^FH\^FDI  [[SHIPTO.CITYSTATEZIP]]^FS" & vbCrLf & _
                "^FT500,670" & vbCrLf & _
                "^A0N,30,28^FH\^FDP  [[SHIPTO.COUNTRY]]^FS" & vbCrLf & _
                "^FT500,740" & vbCrLf & _
                "^A0N,30,28^FH\^FDT^FS" & vbCrLf & _
                "^FT500,780" & vbCrLf & _
                "^A0N,30,28^FH\^FDO^FS" & vbCrLf & _
                "^FT40,850" & vbCrLf & _
                "^A0N,30,28^FH\^FD[[PERSONALMESSAGE.LINE1]]^FS" & vbCrLf & _
                "^FT40,890" & vbCrLf & _
                "^A0N,30,28^FH\^FD[[PERSONALMESSAGE.LINE2]]^FS " & vbCrLf & _
                "^FT40,950" & vbCrLf & _
                "^FT40,1000" & vbCrLf & _
                "^A0N,30,28^FH\^FDP.O. #  [[PONUM]]    ORDER #  [[ORDERNUM]]^FS" & vbCrLf & _
                "^FT40,1050" & vbCrLf & _
                "^A0N,30,28^FH\^FDPickList #  [[PICKLISTNUM]]  Ship Date:  [[SHIPDATE]]^FS " & vbCrLf & _
                "^FO40,1100" & vbCrLf & _
                "^GB1020,0,1^FS" & vbCrLf & _
                "^FT40,1150" & vbCrLf & _
                "^A0N,30,28^FH\^FDQTY             MODEL #            DESCRIPTION^FS" & vbCrLf & _
                "^FO40,1175" & vbCrLf & _
                "^GB1020,0,1^FS" & vbCrLf & _
                "^FT40,1250" & vbCrLf & _
                "^A0N,30,28^FH\^FD[[QUANTITY]]       [[MODELNUM]]             [[DESCRIPTION]]^FS" & vbCrLf & _
                "^FO40,1275" & vbCrLf & _
                "^GB1020,0,1^FS" & vbCrLf & _
                "^FT40,1360" & vbCrLf & _
                "^A0N,30,28^FH\^FDIf you need to return this product, do not take it to^FS " & vbCrLf & _
                "^FT40,1400" & vbCrLf & _
                "^A0N,30,28^FH\^FD[[MAIN.NAME]].^FS  " & vbCrLf & _
                "^FT40,1440" & vbCrLf & _
                "^A0N,30,28^FH\^FDPlease call 800-555-0199 or eMail^FS" & vbCrLf & _
                "^FT40,1480" & vbCrLf & _
                "^A0N,30,28^FH\^FDreturns@vendor.example for complete return instructions & RA#.^FS" & vbCrLf & _
                "^FT40,1520" & vbCrLf & _
                "^A0N,30,28^FH\^FD  Return without proper authorization may delay your credit.^FS" & vbCrLf & _
                "^FT40,1540" & vbCrLf & _
                "^A0N,30,28^FH\^FD^FS" & vbCrLf & _
                "^PQ1,0,1,Y" & vbCrLf & _
                "^XZ"

    ''' <summary>
    ''' Starts as the raw default template, and the constructor body then overwrites it with the
    ''' processed text. If processing throws, myFormat keeps whatever it held before, so it can
    ''' remain the unprocessed default.
    ''' </summary>
    Private myFormat As String = DEFAULT_TEMPLATE
    Public ReadOnly Property LabelFormat() As String
        Get
            Return myFormat
        End Get
    End Property

    ''' <summary>
    ''' The Boolean result and ErrMsg are discarded, so a failure here is signalled only by the beep
    ''' in SetPackingLabelTemplate.
    ''' </summary>
    Public Sub New()
        SetPackingLabelTemplate(DEFAULT_TEMPLATE, Nothing)
    End Sub

    Public Sub New(ByVal Template As String)
        SetPackingLabelTemplate(Template, Nothing)
    End Sub

    ''' <summary>
    ''' Fills the stored format with values from the package's delivery document, delivery item and
    ''' line item. Any exception, including a NullReferenceException from a Nothing field such as
    ''' ShipTo.Name2, is logged and Nothing is returned instead of bytes.
    ''' </summary>
    Public Function BuildPackingLabelFormat(ByVal Pkg As DataTypes.PackageDetail) As Byte()
        Try
            Dim shipCSZ, billCSZ, label As String
            Dim sscc As NorthernApex.GS1.SSCC
            Dim EAN128, SGTIN96 As String

            ' Builds "City, State  Zip" with two spaces before the zip. For example, Springfield,
            ' IL, 62701 gives "Springfield, IL  62701", and the comma is later turned into a
            ' space.
            shipCSZ = Pkg.DelDoc.Delivery.ShipTo.City & ", " & Pkg.DelDoc.Delivery.ShipTo.State & "  " & Pkg.DelDoc.Delivery.ShipTo.Zip

            billCSZ = Pkg.DelDoc.Delivery.BillTo.City & ", " & Pkg.DelDoc.Delivery.BillTo.State & "  " & Pkg.DelDoc.Delivery.BillTo.Zip

            SGTIN96 = Pkg.SGTIN96Value.GetEncodingString()
            sscc = Pkg.SSCC96Value.SSCCValue
            EAN128 = String.Format("00{0}{1}{2}", sscc.ExtensionDigit, sscc.CompanyPrefix, sscc.SerialNumber)
            Dim pm1, pm2, pm3, pm4 As String
            pm1 = ""
            pm2 = ""
            pm3 = ""
            pm4 = ""
            ' pm1 receives the whole joined message, and pm2, pm3 and pm4 each take the text from
            ' character 50, 100 or 150 to the end. For a 120-character message, pm1 holds all 120
            ' characters, pm2 holds characters 50–119, pm3 holds 100–119, and pm4 stays empty.
            If Pkg.DelDoc.Delivery.EndMessage IsNot Nothing Then
                Dim EndMessage As String = String.Join(" ", Pkg.DelDoc.Delivery.EndMessage)
                If EndMessage.Length > 0 Then pm1 = EndMessage.Substring(0)
                If EndMessage.Length > 50 Then pm2 = EndMessage.Substring(50)
                If EndMessage.Length > 100 Then pm3 = EndMessage.Substring(100)
                If EndMessage.Length > 150 Then pm4 = EndMessage.Substring(150)
            End If

            ' Each argument sits at the index of its token in SetPackingLabelTemplate's list. For
            ' example, argument 4 is the ship-to name for SHIPTO.NAME, and arguments 11 and 12 are
            ' empty strings for SSCC and SGTIN96. Most text values have commas (Chr 44) and
            ' asterisks (Chr 42) replaced by spaces. ProductId has only commas replaced, and
            ' ExpQty, Type, EAN and YUE1Line are passed unchanged.
            label = String.Format(myFormat, _
                        Pkg.DelDoc.Delivery.BillTo.Name.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.Delivery.BillTo.Address.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        billCSZ.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.Delivery.BillTo.Country.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.Delivery.ShipTo.Name.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.Delivery.ShipTo.Name2.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.Delivery.ShipTo.Address.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.Delivery.ShipTo.Address2.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.Delivery.ShipTo.Address3.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        shipCSZ.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.Delivery.ShipTo.Country.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        "", _
                        "", _
                        Pkg.DelDoc.Delivery.Type, _
                        Pkg.DelItem.EAN, _
                        Pkg.DelDoc.Delivery.YUE1Line, _
                        Pkg.DelItem.CPO.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelItem.PODate.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelItem.SKU.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelItem.PO.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Pkg.DelDoc.DocNum.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        Now.ToShortDateString(), _
                        Pkg.LineItem.ExpQty, _
                        Pkg.LineItem.ProductId.Replace(Chr(44), Chr(32)), _
                        Pkg.LineItem.DelItem.Description.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        pm1.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        pm2.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        pm3.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)), _
                        pm4.Replace(Chr(44), Chr(32)).Replace(Chr(42), Chr(32)))
            ' Encoding.ASCII turns any character outside 7-bit ASCII into "?", so accented names
            ' print with question marks.
            Return System.Text.Encoding.ASCII.GetBytes(label)
        Catch ex As Exception
            ' Appends to Utility.log in the process's current directory. The timestamp and the
            ' exception text run together with no separator. An error while writing the log is not
            ' caught and propagates to the caller.
            Dim sw As System.IO.StreamWriter
            sw = System.IO.File.AppendText("Utility.log")
            sw.WriteLine("PackingLabel.BuildPackingLabelFormat(): " & Now.ToString() & ex.ToString())
            sw.Flush()
            sw.Close()
        End Try

        ' Reached only after the Catch block, so a caller must check for Nothing before sending
        ' the bytes.
        Return Nothing
    End Function

    ''' <summary>
    ''' Processes a template and stores the result in myFormat. ErrMsg is never assigned, and no
    ''' Return statement sets the Boolean.
    ''' </summary>
    Public Function SetPackingLabelTemplate(ByVal Template As String, ByRef ErrMsg As String) As Boolean
        Try
            ' A name's position in this array is the number placed in its marker and the argument
            ' index BuildPackingLabelFormat uses for its value.
            Dim tokenNames As String() = _
            { _
                "MAIN.NAME", _
                "MAIN.ADDRESS", _
                "MAIN.CITYSTATEZIP", _
                "MAIN.COUNTRY", _
                "SHIPTO.NAME", _
                "SHIPTO.NAME2", _
                "SHIPTO.ADDRESS", _
                "SHIPTO.ADDRESS2", _
                "SHIPTO.ADDRESS3", _
                "SHIPTO.CITYSTATEZIP", _
                "SHIPTO.COUNTRY", _
                "SSCC", _
                "SGTIN96", _
                "ORDERTYPE", _
                "ITEMEAN", _
                "SHIPDATE", _
                "CPONUM", _
                "PODATE", _
                "SKU", _
                "PONUM", _
                "ORDERNUM", _
                "ORDERSHIPDATETOP", _
                "QUANTITY", _
                "MODELNUM", _
                "DESCRIPTION", _
                "PERSONALMESSAGE.LINE1", _
                "PERSONALMESSAGE.LINE2", _
                "PERSONALMESSAGE.LINE3", _
                "PERSONALMESSAGE.LINE4" _
            }

            Dim label, line, token As String
            Dim i, p As Integer
            label = Template
            ' Backslashes are doubled before quotes are escaped, so the backslash added in front
            ' of each quote is not doubled again. For example, a"b\ becomes a\"b\\.
            label = Replace(label, "\", "\\")
            label = Replace(label, """", "\""")

            For i = 0 To tokenNames.Length - 1
                ' The search string is the bare name, so the surrounding [[ and ]] stay in the
                ' label. For example, [[SHIPTO.NAME]] becomes [[\4"]].
                token = "" & tokenNames(i) & ""
                line = "\" & CStr(i) & """"
                ' Each pass searches from the start, uses an ordinal case-sensitive match, and
                ' replaces one occurrence until none remain. The loop ends because the inserted
                ' marker contains only a backslash, digits and a quote, never a token name.
                Do
                    p = label.IndexOf(token, StringComparison.Ordinal)
                    If p <> -1 Then
                        label = label.Remove(p, token.Length)
                        label = label.Insert(p, line)
                    End If
                Loop While p <> -1
            Next
            ' Assigned only after every name has been replaced, so an exception earlier leaves the
            ' previous format in place.
            myFormat = label
        Catch ex As Exception
            ' The only failure signal is a beep: ErrMsg stays unchanged and myFormat is not
            ' updated.
            Beep()
        End Try
    End Function
    End Class
