' Builds ZPL label jobs for a packing list that spans several label pages, and returns each page
' as ASCII bytes. Page 1 fills PACKING_LABEL_PAGE1_TEMPLATE with addresses, order data and up to
' 45 item rows taken from the delivery document. Each later page fills
' PACKING_LABEL_PAGEX_TEMPLATE with up to 50 further order line items, and a separate
' shipping-side page prints only its page number. Item rows come from ITEM_DETAIL_LINE_TEMPLATE at
' y positions that step by 18 dots. The shared builders keep no state; on an exception they write
' the message to a file under gLogFolder and return Nothing.
Imports System.IO
Imports System.Text

Public Class MultiItemPackListLabel
    ''' <summary>
    ''' Shipping-side page: {0} is the page number, printed in large font. ^PW812 and ^LL1218 set
    ''' the print width and label length in dots, and ^PQ1,0,1,Y prints one copy.
    ''' </summary>
    Public Const SHIPPING_LABEL_PAGEX_TEMPLATE As String = _
        "^XA" & _
        "^MMT" & _
        "^PW812" & _
        "^LL1218" & _
        "^LS0" & _
        "^FT80,935^A0N,73,72^FDPacking List Page {0}^FS" & _
        "^PQ1,0,1,Y^XZ"

    ''' <summary>
    ''' Placeholders {0} to {8} take the picklist number, the customer name, three sold-to lines,
    ''' three ship-to lines and the fixed-width order row. {9} takes the concatenated item rows, so
    ''' that text must already be ZPL.
    ''' </summary>
    Public Const PACKING_LABEL_PAGE1_TEMPLATE As String = _
        "^XA" & _
        "^MMT" & _
        "^PW812" & _
        "^LL1218" & _
        "^LS0" & _
        "^FT50,360^AAN,18,10^FDPicklist #:^FS" & _
        "^FT210,360^AAN,18,10^FD{0}^FS" & _
        "^FT50,385^AAN,18,10^FDCustomer:^FS" & _
        "^FT175,385^AAN,18,10^FD{1}^FS" & _
        "^FT50,410^AAN,18,10^FDSold to:^FS" & _
        "^FT50,430^AAN,18,10^FD{2}^FS" & _
        "^FT50,448^AAN,18,10^FD{3}^FS" & _
        "^FT50,466^AAN,18,10^FD{4}^FS" & _
        "^FT400,410^AAN,18,10^FDShip to:^FS" & _
        "^FT400,430^AAN,18,10^FD{5}^FS" & _
        "^FT400,448^AAN,18,10^FD{6}^FS" & _
        "^FT400,466^AAN,18,10^FD{7}^FS" & _
        "^FT40,519^AAN,18,10^FDOrder No.       Date            Req Date        PO^FS" & _
        "^FX PO:15, NOW():15, PODate:15, CPO:15^FS" & _
        "^FT51,544^AAN,18,10^FD{8}^FS" & _
        "^FT40,596^AAN,18,10^FDLine   Item               Description                 Qty^FS" & _
        "^FO40,606^GB700,0,2^FS" & _
        "^FX Item Details - First Line 329+300, each line after +18 - Max 45 Rows - Counter:6, ProductId:18, Description:27, ExpQty:3 ^FS" & _
        "{9}" & _
        "^PQ1,0,1,Y^XZ"

    ''' <summary>
    ''' {0} is the y coordinate of the row and {1} the preformatted row text. Every row starts at x
    ''' = 40.
    ''' </summary>
    Public Const ITEM_DETAIL_LINE_TEMPLATE As String = _
        "^FT40,{0}^AAN,18,10^FD{1}^FS"

    ''' <summary>
    ''' {0} is the picklist number, {1} the page number, {2} the order row and {3} the concatenated
    ''' item rows. This template has no address block, so the item rows start higher than on page 1.
    ''' </summary>
    Public Const PACKING_LABEL_PAGEX_TEMPLATE As String = _
        "^XA" & _
        "^MMT" & _
        "^PW812" & _
        "^LL1218" & _
        "^LS0" & _
        "^FT50,360^AAN,18,10^FDPicklist #:^FS" & _
        "^FT210,360^AAN,18,10^FD{0}^FS" & _
        "^FT530,360^AAN,18,10^FDPage {1}^FS" & _
        "^FT50,413^AAN,18,10^FDOrder No.       Date            Req Date        PO^FS" & _
        "^FX PO:15, NOW():15, PODate:15, CPO:15^FS" & _
        "^FT50,438^AAN,18,10^FD{2}^FS" & _
        "^FT40,492^AAN,18,10^FDLine   Item               Description                 Qty^FS" & _
        "^FO40,508^GB700,0,2^FS" & _
        "^FX Starting Line = 234+300, Each Line after = +18 - Max 50 Lines^FS" & _
        "{3}" & _
        "^PQ1,0,1,Y^XZ"

    ''' <summary>
    ''' Holds the template converted by SetPackingLabelTemplate. It stays empty until a call
    ''' succeeds, and a failed call leaves it unchanged.
    ''' </summary>
    Private m_PackingLabelTemplate As String = ""

    'Build a byte array for the first page of a 2 page packing label including the standard Packing List Label 
    Public Shared Function BuildPackingLabelPage1(ByVal Pkg As DataTypes.PackageDetail) As Byte()

        Try
            Dim sShipTo = Pkg.DelDoc.Delivery.ShipTo.City & ", " & Pkg.DelDoc.Delivery.ShipTo.State & " " & Pkg.DelDoc.Delivery.ShipTo.Zip
            Dim sSoldTo = Pkg.DelDoc.Delivery.BillTo.City & ", " & Pkg.DelDoc.Delivery.BillTo.State & " " & Pkg.DelDoc.Delivery.BillTo.Zip

            Dim sFormat As String = "{0} {1} {2} {3}"
            ' Each field is padded and cut to 15 characters, and the date is padded only. The four
            ' fields are joined by single spaces, so the row is 63 characters and lines up under
            ' the header columns. A Nothing PO, PODate or CPO throws, which is logged, and the
            ' method then returns Nothing.
            Dim sOrderInfo As String = String.Format(sFormat, _
                                                     Pkg.DelItem.PO.PadRight(15, " "c).Substring(0, 15), _
                                                     Date.Now.ToString("MM/dd/yyyy").PadRight(15, " "c), _
                                                     Pkg.DelItem.PODate.PadRight(15, " "c).Substring(0, 15), _
                                                     Pkg.DelItem.CPO.PadRight(15, " "c).Substring(0, 15))

            Dim sDetailLine As String
            ' Row i is printed at y = 629 + 18 × (i − 1). For example, row 3 lands at 665.
            Dim FirstDetailLinePosition = 329 + 300
            Dim LineHeight = 18
            Dim DetailsLines As String = ""

            ' With 60 delivery items, only the first 45 are printed here. With 10 items, 10 rows
            ' are printed.
            Dim TotalDetailLines = Pkg.DelDoc.Items.Count
            If TotalDetailLines > 45 Then
                TotalDetailLines = 45 'With Only 1 page, there are a maxmimum of 45 lines...
            End If

            For i As Integer = 1 To TotalDetailLines
                Dim pdi As DataTypes.DeliveryItem = Pkg.DelDoc.Items(i - 1)
                ' The counter is right-aligned in 6 characters, ProductId is cut to 18 and
                ' Description to 27. Encoding runs after the cut, so each ^ or ~ in a field widens
                ' that column by four characters.
                sDetailLine = String.Format(sFormat, i.ToString().PadLeft(6, " "c), _
                                            HTMLEncodePrintCChars(pdi.ProductId.PadRight(18, " "c).Substring(0, 18)), _
                                            HTMLEncodePrintCChars(pdi.Description.PadRight(27, " "c).Substring(0, 27)), _
                                            pdi.ExpQty.ToString())
                DetailsLines = DetailsLines & String.Format(ITEM_DETAIL_LINE_TEMPLATE, FirstDetailLinePosition + _
                                                                       (LineHeight * (i - 1)), sDetailLine) & Chr(13)
            Next

            ' Every text field is encoded before insertion except DetailsLines, whose rows were
            ' encoded field by field and already hold ZPL commands.
            Dim sDetails = String.Format(PACKING_LABEL_PAGE1_TEMPLATE, HTMLEncodePrintCChars(Pkg.DelDoc.DocNum), _
                                                    HTMLEncodePrintCChars(Pkg.DelDoc.Delivery.ShipTo.Name), _
                                                    HTMLEncodePrintCChars(Pkg.DelDoc.Delivery.BillTo.Name), _
                                                    HTMLEncodePrintCChars(Pkg.DelDoc.Delivery.BillTo.Address), _
                                                    HTMLEncodePrintCChars(sSoldTo), _
                                                    HTMLEncodePrintCChars(Pkg.DelDoc.Delivery.ShipTo.Name), _
                                                    HTMLEncodePrintCChars(Pkg.DelDoc.Delivery.ShipTo.Address), _
                                                    HTMLEncodePrintCChars(sShipTo), _
                                                    HTMLEncodePrintCChars(sOrderInfo), _
                                                        DetailsLines)

            ' File.CreateText replaces this file on every call, so it always holds only the most
            ' recent page 1. The header line counts Order.LineItems, while the rows printed come
            ' from DelDoc.Items.
            Dim sw = File.CreateText(gLogFolder & "PackingListLabelPage1.txt")
            sw.WriteLine(String.Format("{0} - Line Items: {1}, Detail Lines: {2}{3}{4}", Date.Now.ToString(), _
                                       Pkg.Order.LineItems.Count.ToString(), TotalDetailLines, Chr(13), sDetails))
            sw.Flush()
            sw.Close()

            ' Encoding.ASCII turns any character outside ASCII into '?', so accented names print
            ' with question marks.
            Return Encoding.ASCII.GetBytes(sDetails)
        Catch e As Exception
            ' This error log is shared by all three builders and is overwritten each time, so only
            ' the latest failure is kept.
            Dim sw = File.CreateText(gLogFolder & "PackingListLabel.txt")
            sw.WriteLine(String.Format("{0:G} - Build Packing List Page 1: Error: {1}", Date.Now.ToString(), e.Message))
            sw.Flush()
            sw.Close()
        End Try
        Return Nothing
    End Function
    'Build a byte array for a page x of a multiple page packing label including the standard Packing List Label
    Public Shared Function BuildPackingLabelPageX(ByVal pageNum As Integer, ByVal Pkg As DataTypes.PackageDetail) As Byte()
        Try
            ' Orders with 45 line items or fewer fit on page 1 and get no extra page, and the caller
            ' receives Nothing.
            If (Pkg.Order.LineItems.Count <= 45) Then
                Return Nothing 'This method is for second page when packing list is multiple pages
            End If

            Dim sFormat As String = "{0} {1} {2} {3}"
            Dim sOrderInfo As String = String.Format(sFormat, _
                                                     Pkg.DelItem.PO.PadRight(15, " "c).Substring(0, 15), _
                                                     Date.Now.ToString("MM/dd/yyyy").PadRight(15, " "c), _
                                                     Pkg.DelItem.PODate.PadRight(15, " "c).Substring(0, 15), _
                                                     Pkg.DelItem.CPO.PadRight(15, " "c).Substring(0, 15))

            Dim sDetailLine As String
            ' Row index i (counting from 0) is printed at y = 534 + 18 × i. For example, the 50th
            ' row lands at 1416.
            Dim FirstDetailLinePosition = 234 + 300
            Dim LineHeight = 18
            Dim DetailsLines As String = ""
            ' Later pages read Order.LineItems, not DelDoc.Items as page 1 does. Page 1 holds 45
            ' items, so page 2 starts at item 46, page 3 at item 96.
            Dim StartLine = 45 + 50 * (pageNum - 2) + 1

            ' Example: 120 line items on page 2 gives 120 - 45 = 75, cut to 50 lines, read from
            ' StartLine 46. A count of zero or less prints the page with no item lines.
            Dim TotalDetailLines = Pkg.Order.LineItems.Count - (45 + (50 * (pageNum - 2)))
            If TotalDetailLines > 50 Then
                TotalDetailLines = 50 'There are a maxmimum of 50 lines for all other pages...
            End If

            For i As Integer = 0 To TotalDetailLines - 1
                ' The list index is zero-based. On page 2, with i = 0 and StartLine = 46, it reads
                ' index 45, which is the 46th item. An index past the end throws and is logged.
                Dim pdi As DataTypes.LineItemDetail = Pkg.Order.LineItems(i + StartLine - 1)
                ' The printed line number continues the count from page 1, so page 2 numbers its
                ' rows from 46 onward.
                sDetailLine = String.Format(sFormat, (StartLine + i).ToString().PadLeft(6, " "c), _
                                            HTMLEncodePrintCChars(pdi.ProductId.PadRight(18, " "c).Substring(0, 18)), _
                                            HTMLEncodePrintCChars(pdi.Description.PadRight(27, " "c).Substring(0, 27)), _
                                            pdi.ExpQty.ToString())
                DetailsLines = DetailsLines & String.Format(ITEM_DETAIL_LINE_TEMPLATE, FirstDetailLinePosition + _
                                                                       (LineHeight * i), sDetailLine)
            Next

            ' pageNum goes in unencoded because it is an integer.
            Dim sDetails = String.Format(PACKING_LABEL_PAGEX_TEMPLATE, HTMLEncodePrintCChars(Pkg.DelDoc.DocNum), pageNum, _
                                     HTMLEncodePrintCChars(sOrderInfo), _
                                        DetailsLines)

            Return Encoding.ASCII.GetBytes(sDetails)
        Catch e As Exception
            Dim sw = File.CreateText(gLogFolder & "PackingListLabel.txt")
            sw.WriteLine(String.Format("{0:G} - Build Packing List Page {1}: Error: {2}", Date.Now.ToString(), pageNum, e.Message))
            sw.Flush()
            sw.Close()
        End Try
        Return Nothing
    End Function
    'Build byte array for the shipping side of any page of a multiple page packing label
    Public Shared Function BuildPackingLabelShippingSidePageX(ByVal pageNum As Integer) As Byte()
        Try
            ' For example, pageNum 3 produces a label reading "Packing List Page 3". The method
            ' does not check that the page exists.
            Dim sDetails As String = String.Format(SHIPPING_LABEL_PAGEX_TEMPLATE, pageNum)

            Return Encoding.ASCII.GetBytes(sDetails)
        Catch e As Exception
            Dim sw = File.CreateText(gLogFolder & "PackingListLabel.txt")
            sw.WriteLine(String.Format("{0:G} - Build Packing List Shipping Side Page {1}: Error: {2}", Date.Now.ToString(), pageNum, e.Message))
            sw.Flush()
            sw.Close()
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Turns a user template into a String.Format-style form. Each ^XZ gains a print-quantity
    ''' command, each "{0}" becomes "0", and each "&lt;known ZPL fragment&gt;" marker is replaced by
    ''' "^XZ", the fragment's index in strArray, and "{0}". The method returns True and stores the
    ''' result, or it sets ErrMsg and returns False.
    ''' </summary>
    Public Function SetPackingLabelTemplate(ByVal Template As String, ByRef ErrMsg As String) As Boolean
        Try
            Dim strArray() As String = _
             {"^XA", _
              "^MMT", _
              "^PW812", _
              "^LL1218", _
              "^LS0", _
              "^FT129,797^A0N,18,10^FDShip ", _
              "^FT129,815^A0N,18,10^FDTo:", _
              "^FT129,831^A0N,18,10^FDCallerName^FS^FT129,849^A0N,18,10", _
              "^FDfaxNumber^FS^FT129,867^A0N,18,10^FSmailStop^FS^FT129,885^A0N,18,10^FS", _
              "addressLine1^FS^FT129,903^A0N,18,10^FSaddressLine2^FS^FT394,797", _
              "^A0N,18,10^FD^FT394,815^A0N,18,10^FD", _
              "^FT394,831^A0N,18,10^FD^FS", _
              "^FT394,849^A0N,18,10^FD^FS", _
              "^FT394,867^A0N,18,10^FD^FS^FT394,885^A0N,18,10^FD^FS", _
              "^FT394,903^A0N,18,10^FD^FS", _
              "^BY3,3,90^FT458,357^BCB,,Y,N", _
              "^FD>5barCodeData^FS", _
              "^FT49,410^AAN,18,10^FDPicklist #:^FS", _
              "^FT209,410^AAN,18,10^FDdocNum^FS", _
              "^FT49,435^AAN,18,10^FDAddress Code:^FS", _
              "^FT174,435^AAN,18,10^FDinvcLoc___^FS", _
              "^FT49,458^AAN,18,10^FDSold to:^FS^FT49,478^AAN,18,10^FDbillToCompany^FS", _
              "^FT49,500^AAN,18,10^FDbillToAddress^FS^FT49,518^AAN,18,10^FDbillToCityStateZip^FS"}

            ' This runs before the markers are replaced, so the "^XZ" inside the inserted markers
            ' does not gain a ^PQ command.
            Template = Template.Replace("^XZ", "^PQ1,0,1,Y^XZ")
            ' Literal "{0}" text is removed first, so the only "{0}" placeholders left are the
            ' ones inserted below.
            Template = Template.Replace("{0}", "0")
            For i As Integer = 0 To strArray.Length - 1
                Dim s As String
                Dim tmpTemplate As String
                ' The match ignores case. For example, "<^ls0>" matches element 4 and becomes
                ' "^XZ4{0}".
                s = "<" & strArray(i) & ">"
                tmpTemplate = "^XZ" & CStr(i) & "{0}"
                Dim ix As Integer
                ' The loop repeats until no marker for this element is left, so repeated markers
                ' are all replaced. The inserted text contains no "<", so it cannot form a new
                ' marker itself.
                Do
                    ix = Template.IndexOf(s, StringComparison.OrdinalIgnoreCase)
                    If ix <> -1 Then
                        Template = Template.Remove(ix, s.Length)
                        Template = Template.Insert(ix, tmpTemplate)
                    End If
                Loop While ix <> -1
            Next
            m_PackingLabelTemplate = Template
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Field text with the printer's control characters (ZPL's ^ and ~) written as HTML
    ''' character references, so that text from a delivery cannot end or start a command.
    ''' </summary>
    Private Shared Function HTMLEncodePrintCChars(ByVal Text As String) As String
        ' The ^ replacement runs first. Neither replacement string contains ^ or ~, so the second
        ' Replace cannot alter the output of the first. A Nothing Text throws.
        Return Text.Replace("^", "&#94;").Replace("~", "&#126;")
    End Function
End Class
