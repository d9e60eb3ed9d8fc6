' Handles device and SAP events on the main form and fills its order and line-item lists. Each
' event handler checks InvokeRequired and, when called off the form's thread, re-posts itself
' through BeginInvoke with the same arguments, so the UI work runs on the form's thread.
' Exceptions in the handlers are caught and written to the log instead of reaching the caller.
' LoadOrders rebuilds the orders list and totals from _shippingManager.OrderList, while
' SetSelectedIndex stores _currentIndex and calls UpdateLineItems to show that order's line items.
Imports RenleTro
Imports Holders

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    Private Sub OnConnectionStateChanged(ByVal sender As DIOControl, ByVal isConnected As Boolean)
        Try
            If Me.InvokeRequired() Then
                ' BeginInvoke queues the call and returns without waiting, so the thread raising
                ' the event is not blocked by the UI update.
                Me.BeginInvoke(New DIOControl.ConnectionStateChangeDelegate(AddressOf OnConnectionStateChanged), _
                    New Object() {sender, isConnected})
            Else
                UpdateDioStatus()
            End If
        Catch ex As Exception
            WriteLogEntry("Error processing control connection state change: " & ex.Message, New Object() {})
        End Try
    End Sub

    Private Sub OnInputsChanged(ByVal sender As DIOControl, ByVal inputs1to8 As UShort, ByVal inputs9to16 As UShort)
        Try
            If Me.InvokeRequired() Then
                Dim r As IAsyncResult = Me.BeginInvoke(New DIOControl.InputsChangedDelegate(AddressOf OnInputsChanged), _
                                                       New Object() {sender, inputs1to8, inputs9to16})
            Else
                ' Bit 8 of inputs9to16 drives the entry image and bit 12 drives the exit image,
                ' each giving index 0 or 1. For example, &H0100 gives entry 1 and exit 0.
                lblProductEntry.ImageIndex = (inputs9to16 >> 8) And &H1
                lblProductExit.ImageIndex = (inputs9to16 >> 12) And &H1
            End If
        Catch ex As Exception
            WriteLogEntry("Error processing input changed event: " & ex.Message, New Object() {})
        End Try
    End Sub

    Private Sub OnOutputsChanged(ByVal sender As DIOControl, ByVal outputs1to8 As Byte, ByVal outputs9to16 As Byte)
        Try
            If Me.InvokeRequired() Then
                Dim r As IAsyncResult = Me.BeginInvoke(New DIOControl.OutputsChangedDelegate(AddressOf OnOutputsChanged), _
                                                       New Object() {sender, outputs1to8, outputs9to16})
            Else
                ' The mask gives 0 to 3 and the Or forces bit 1 on, so the index is always 2 or 3.
                ' Only bit 1 of outputs9to16 decides it: &H02 gives 3, while &H00 or &H04 gives 2.
                lblConveyorEnabled.ImageIndex = 2 Or ((outputs9to16 >> 1) And &H3)
            End If
        Catch ex As Exception
            WriteLogEntry("Error processing output changed event: " & ex.Message, New Object() {})
        End Try
    End Sub

    Private Sub OnObservationSentToSap(ByVal sapInfo As SAPAIIControl.SAPPostInfo)
        Try
            If Me.InvokeRequired() Then
                Dim r As IAsyncResult = Me.BeginInvoke(New SAPAIIControl.ObservationSentToSAPDelegate(AddressOf OnObservationSentToSap), _
                                                        New Object() {sapInfo})
            Else
                ' The post is written to the database only while it is open. ApplyPostResult runs
                ' either way.
                If _database.IsOpen Then
                    _database.LogSAPPost(sapInfo)
                End If

                ApplyPostResult(sapInfo)
            End If
        Catch ex As Exception
            WriteLogEntry("Error processing observation sent to SAP event: " & ex.Message, New Object() {})
        End Try
    End Sub

    Private Sub OnReplyReceivedFromSap(ByVal sapInfo As SAPAIIControl.SAPReplyInfo)
        Try
            If Me.InvokeRequired() Then
                Me.BeginInvoke(New SAPAIIControl.ReplyReceivedFromSAPDelegate(AddressOf OnReplyReceivedFromSap), _
                                                            New Object() {sapInfo})
            Else
                ' When the status for this reply's Id reports Running for "OutputsSimulated", the
                ' reply is dropped. It is not passed to the shipping manager, logged or shown.
                If File_status.GetPLCStatus(sapInfo.Id, "OutputsSimulated", True) = State.Running Then
                    Exit Sub
                End If

                ' The shipping manager takes the reply before it is logged and displayed.
                _shippingManager.ReplyFromSAP(sapInfo)

                If _database.IsOpen Then
                    _database.LogSAPReply(sapInfo)
                End If

                ShowReply(sapInfo)
            End If
        Catch ex As Exception
            WriteLogEntry("Error processing reply received from SAP event: " & ex.Message, New Object() {})
        End Try
    End Sub

    Private Sub OnPingStatusChanged(ByVal receivingPings As Boolean)
        Try
            If Me.InvokeRequired() Then
                Dim r As IAsyncResult = Me.BeginInvoke(New SAPPingControl.StatusChangedDelegate(AddressOf OnPingStatusChanged), _
                                                   New Object() {receivingPings})
            Else
                UpdateSapStatus()
            End If

        Catch ex As Exception
            WriteLogEntry("Error processing ping received event: " & ex.Message, New Object() {})
        End Try
    End Sub

    Private Sub ShowLineNumber()

        lblConveyorNumValue.Text = Settings.LineNum.ToString()
    End Sub

    Private Sub LoadOrders()
        Dim orderList As List(Of DataTypes.OrderDetail)
        Dim currentQty As Integer
        Dim expQty As Integer
        Dim items() As String

        ' The display is reset before the null checks, so it ends up cleared even when there are
        ' no orders to load.
        ResetDisplay()

        If _shippingManager Is Nothing Then
            Exit Sub
        End If

        orderList = _shippingManager.OrderList

        If orderList Is Nothing Then
            Exit Sub
        End If

        If Not _shippingManager.AllowLoadInAnyOrder Then
            lblLoadOrderStatus.Text = "NO"
        Else
            lblLoadOrderStatus.Text = "YES"
        End If

        lvwOrders.Items.Clear()

        expQty = 0
        currentQty = 0

        For Each o As DataTypes.OrderDetail In orderList
            items = New String() {o.DocNum, o.ExpQty.ToString(), o.CurrentQty.ToString()}
            Dim li As New ListViewItem(items)
            ' Completed orders are greyed but still listed and still counted in the totals.
            If o.IsComplete Then
                li.ForeColor = Color.LightGray
            End If

            lvwOrders.Items.Add(li)

            expQty = expQty + o.ExpQty
            currentQty = currentQty + o.CurrentQty
        Next

        ' The totals sum every order. For example, ExpQty 10 and 5 with CurrentQty 4 and 5 show 15
        ' and 9.
        lblTotalOrderExpQty.Text = expQty.ToString(vbNullString)
        lblTotalOrderCurrentQty.Text = currentQty.ToString(vbNullString)

        UnCheckAllOrders()
    End Sub

    Private Sub SetSelectedIndex(ByVal selectedIndex As Integer)
        ' Selecting the index already shown does nothing. To force a redraw of the same order,
        ' call UpdateLineItems directly.
        If _currentIndex = selectedIndex Then
            Exit Sub
        End If

        _currentIndex = selectedIndex
        UpdateLineItems()
    End Sub

    Private Sub UpdateLineItems()
        If _shippingManager Is Nothing Then
            Exit Sub
        End If

        Dim orderList As List(Of DataTypes.OrderDetail) = _shippingManager.OrderList
        If orderList Is Nothing Then
            Exit Sub
        End If

        Dim data As DataTypes.OrderDetail
        Dim currentQty As Integer
        Dim expQty As Integer
        Dim items() As String

        ' Any index outside the list, including a negative one, clears the line items and their
        ' totals instead of throwing.
        If _currentIndex >= 0 And _currentIndex < orderList.Count Then
            data = _shippingManager.OrderList(_currentIndex)
            lblLineItemsDocNumValue.Text = data.DocNum

            Me.Refresh() 'Update all text before iterations
            expQty = 0
            currentQty = 0
            lvwLineItems.Items.Clear()
            ' Line items are summed the same way as orders, and completed ones are greyed.
            For Each lit As DataTypes.LineItemDetail In data.LineItems
                items = New String() {lit.ProductId, lit.Description, lit.ExpQty.ToString(), lit.CurrentQty.ToString()}
                Dim li As New ListViewItem(items)
                If lit.IsComplete Then
                    li.ForeColor = Color.LightGray
                End If

                lvwLineItems.Items.Add(li)

                expQty = expQty + lit.ExpQty
                currentQty = currentQty + lit.CurrentQty
            Next

            lblTotalLineItemExpQty.Text = expQty.ToString(vbNullString)
            lblTotalLineItemCurrentQty.Text = currentQty.ToString(vbNullString)
            UnCheckAllItems() 'redraw so all checked items show up as checked
        Else
            lvwLineItems.Items.Clear()
            lblTotalLineItemExpQty.Text = Nothing
            lblTotalLineItemCurrentQty.Text = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Clears the check mark on every order row. LoadOrders calls it after each rebuild.
    ''' </summary>
    Private Sub UnCheckAllOrders()
        For Each item As ListViewItem In lvwOrders.Items
            item.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Clears the check mark on every line-item row. UpdateLineItems calls it after filling the
    ''' list.
    ''' </summary>
    Private Sub UnCheckAllItems()
        For Each item As ListViewItem In lvwLineItems.Items
            item.Checked = False
        Next
    End Sub

End Class
