' Shows digital-input state, tests a printer on a chosen serial port, and sorts strings for the
' options form's tabs. Input changes arrive through OnInputsChanged, which moves to the UI thread
' and then writes two bit fields into labels. CheckPrinterConnection resets its result labels,
' runs the port test, and reports success, failure or an exception. SegmentComparer orders strings
' by a numeric tail when the text before their first separator matches.
Imports Holders
Imports RenleTro

Partial Public Class frmOptions
    Inherits Form

#Region "DIO Tab"

    ''' <summary>
    ''' The handler may be raised off the UI thread. It re-invokes itself on the UI thread with the
    ''' same arguments and returns, so the labels are only set there.
    ''' </summary>
    Private Sub OnInputsChanged(ByVal d As DIOControl, ByVal PortFlip As UInt16, ByVal Inputs As UInt16)
        Try
            If InvokeRequired Then
                Me.Invoke(New DIOControl.InputsChangedDelegate(AddressOf OnInputsChanged), d, PortFlip, Inputs)
                Return
            End If
            ' Each label shows one field of the input word: shift right, then mask. The shift and
            ' mask amounts come from embedded data.
            lblProductEntry.Text = CStr((Inputs >> EmbeddedDataReader.ReadInt32(9780)) And EmbeddedDataReader.ReadInt32(9784))
            lblProductExit.Text = CStr((Inputs >> EmbeddedDataReader.ReadInt32(9788)) And EmbeddedDataReader.ReadInt32(9792))
        Catch ex As Exception
            ' Errors are logged with their message and are not rethrown to the caller.
            AppStartup.WriteLogEntry(EmbeddedStringReader.ReadString(34686) & ex.Message)
        End Try
    End Sub

#End Region 'DIO Tab

#Region "Printer Tab"

    ''' <summary>
    ''' The labels are cleared first, so a result from an earlier test never stays on screen. With
    ''' no port selected, no test runs.
    ''' </summary>
    Private Sub CheckPrinterConnection()

        lblTopAppSerialTestResult.Text = ""
        lblTopAppSerialTestResult.ForeColor = Color.Black
        lblTopAppSerialTestResultData.Text = ""

        If Not cboTopAppSerialPorts.SelectedItem Is Nothing Then
            Try
                Dim port As String = CStr(cboTopAppSerialPorts.SelectedItem)
                Dim baud As String = Nothing
                Dim printerVersion As String = Nothing

                If _printerControl.TestCommPort(port, EmbeddedDataReader.ReadInt32(9752), baud, printerVersion) Then
                    lblTopAppSerialTestResult.Text = EmbeddedStringReader.ReadString(34589)
                    lblTopAppSerialTestResult.ForeColor = Color.Black
                    ' On success the data label joins the baud and printer version values that are
                    ' set by the test call.
                    lblTopAppSerialTestResultData.Text = baud & EmbeddedStringReader.ReadString(34652) & printerVersion
                Else
                    lblTopAppSerialTestResult.Text = EmbeddedStringReader.ReadString(34661)
                    lblTopAppSerialTestResult.ForeColor = Color.Red
                    lblTopAppSerialTestResultData.Text = ""
                End If

            Catch ex As Exception
                ' An exception counts as a failed test: the text is red and the exception message
                ' goes in the data label.
                lblTopAppSerialTestResult.Text = EmbeddedStringReader.ReadString(34570)
                lblTopAppSerialTestResult.ForeColor = Color.Red
                lblTopAppSerialTestResultData.Text = ex.Message
            End Try
        End If

        ' Visibility is set from embedded flags, with any nonzero value meaning visible. It
        ' applies whether or not a test ran.
        lblTopAppSerialTestResult.Visible = EmbeddedDataReader.ReadInt32(9756) <> 0
        lblTopAppSerialTestResultData.Visible = EmbeddedDataReader.ReadInt32(9760) <> 0

    End Sub

#End Region '--Printer Tab

#Region "Printer Setup Tab"

    Private Sub OnShowDetailsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUseDualHeadPrinter.CheckedChanged
        ' The bottom port can be picked only while the dual-head option is checked.
        cboBottomAppSerialPort.Enabled = ChkUseDualHeadPrinter.Checked
    End Sub

    Private Sub OnPortSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTopAppSerialPorts.SelectedIndexChanged

    End Sub

    Private Sub OnFormShown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown

    End Sub

#End Region 'Printer Setup Tab

#Region "Sorting"

    Private NotInheritable Class SegmentComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            ' Static, so the separator set is built once for each comparer instance and then
            ' reused.
            Static separators As Char() = {ChrW(EmbeddedDataReader.ReadInt32(9820)), ChrW(EmbeddedDataReader.ReadInt32(9828)), ChrW(EmbeddedDataReader.ReadInt32(9836)), ChrW(EmbeddedDataReader.ReadInt32(9844)), ChrW(EmbeddedDataReader.ReadInt32(9852)), ChrW(EmbeddedDataReader.ReadInt32(9860)), ChrW(EmbeddedDataReader.ReadInt32(9868)), ChrW(EmbeddedDataReader.ReadInt32(9876)), ChrW(EmbeddedDataReader.ReadInt32(9884)), ChrW(EmbeddedDataReader.ReadInt32(9892))}
            Dim xs As String = TryCast(x, String)
            Dim ys As String = TryCast(y, String)

            If xs IsNot Nothing AndAlso ys IsNot Nothing Then
                Dim xi As Integer = xs.IndexOfAny(separators)
                Dim yi As Integer = ys.IndexOfAny(separators)

                ' The numeric path also requires the first separator to sit at the same index in
                ' both strings.
                If If(xi < EmbeddedDataReader.ReadInt32(9904), 1, 0) = EmbeddedDataReader.ReadInt32(9908) And xi = yi Then
                    If String.Compare(xs.Substring(EmbeddedDataReader.ReadInt32(9912), xi), ys.Substring(EmbeddedDataReader.ReadInt32(9916), yi), EmbeddedDataReader.ReadInt32(9920) <> 0) = EmbeddedDataReader.ReadInt32(9924) Then
                        ' Val parses the leading number of each tail. Tails worth 3 and 10 give
                        ' -7, so the smaller number sorts first whatever its digit count.
                        Return CInt(Val(xs.Substring(xi)) - Val(ys.Substring(yi)))
                    End If
                End If

                ' Otherwise, and when prefixes differ, the order is by character code.
                Return String.CompareOrdinal(xs, ys)
            End If
            Return EmbeddedDataReader.ReadInt32(9928)
        End Function

    End Class

#End Region 'Sorting

End Class
