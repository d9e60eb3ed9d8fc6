' Refreshes the main form's shipping display from _shippingManager. RefreshOrderDetails updates
' the order rows and their running total, and RefreshSelectedOrder does the same for the line
' items of the order at _currentIndex. LoadPackageLocations binds the in-process package list to a
' grid, and UpdateStateDisplay sets the status label and the four command buttons from the run
' state. _shippingManager and _currentIndex are the shared state. The refresh methods only update
' rows already in the list views, so ResetDisplay, which empties those views, leaves them with
' nothing to update until rows are loaded again.
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes each order's CurrentQty into its existing lvwOrders row, marks complete orders pale
    ''' green and totals the quantities. It returns without changing anything when there is no
    ''' manager, when _currentIndex is below a value from the embedded data, or when OrderList is
    ''' Nothing.
    ''' </summary>
    Private Sub RefreshOrderDetails()
        If _shippingManager Is Nothing Then
            Return
        End If
        If _currentIndex < Holders.EmbeddedDataReader.ReadInt32(6284) Then
            Return
        End If
        Dim orders As List(Of DataTypes.OrderDetail) = _shippingManager.OrderList
        If orders Is Nothing Then
            Return
        End If
        ' All early returns come before SuspendLayout, so no return path skips the matching
        ' ResumeLayout.
        Me.SuspendLayout()
        ' AllowLoadInAnyOrder picks which of two embedded strings lblLoadOrderStatus shows.
        If Not _shippingManager.AllowLoadInAnyOrder Then
            lblLoadOrderStatus.Text = Holders.EmbeddedStringReader.ReadString(28464)
        Else
            lblLoadOrderStatus.Text = Holders.EmbeddedStringReader.ReadString(28529)
        End If
        ' The total starts from an embedded value and adds each order's CurrentQty; with a start
        ' value s and quantities 3 and 5, the label shows s + 8.
        Dim totalQty As Integer = Holders.EmbeddedDataReader.ReadInt32(6288)
        ' lvwOrders rows are reached by the same index as OrderList. Rows must be loaded one
        ' per order in list order, or Items(i) throws or updates the wrong row.
        For i As Integer = Holders.EmbeddedDataReader.ReadInt32(6292) To orders.Count - Holders.EmbeddedDataReader.ReadInt32(6296) Step Holders.EmbeddedDataReader.ReadInt32(6304)
            Dim item As ListViewItem = lvwOrders.Items(i)
            ' Only the sub-item whose index comes from the embedded data is rewritten, so the
            ' other columns of the row keep their text.
            item.SubItems(Holders.EmbeddedDataReader.ReadInt32(6300)).Text = orders(i).CurrentQty.ToString()
            ' BackColor is set only for complete orders and never reset here, so a row that turned
            ' green stays green on later refreshes.
            If orders(i).IsComplete Then
                item.BackColor = Color.PaleGreen
            End If
            totalQty += orders(i).CurrentQty
        Next
        lblTotalOrderCurrentQty.Text = totalQty.ToString()
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Shows the quantities of the order at _currentIndex in lvwLineItems, or empties that list
    ''' when the index test fails.
    ''' </summary>
    Private Sub RefreshSelectedOrder()
        If _shippingManager Is Nothing Then
            Return
        End If
        Dim orders As List(Of DataTypes.OrderDetail) = _shippingManager.OrderList
        If orders Is Nothing Then
            Return
        End If
        ' The test compares a 1-or-0 result against an embedded value and requires _currentIndex <
        ' orders.Count. VB And evaluates both sides, which is harmless here because both are plain
        ' comparisons.
        If If(Holders.EmbeddedDataReader.ReadInt32(6308) > _currentIndex, 1, 0) = Holders.EmbeddedDataReader.ReadInt32(6312) And _currentIndex < orders.Count Then
            Dim order As DataTypes.OrderDetail = _shippingManager.OrderList(_currentIndex)
            Me.SuspendLayout()
            Dim totalQty As Integer = Holders.EmbeddedDataReader.ReadInt32(6316)
            ' lvwLineItems rows are reached by the same index as order.LineItems. The view
            ' must already hold one row per line item in that order, or Items(i) throws.
            For i As Integer = Holders.EmbeddedDataReader.ReadInt32(6320) To order.LineItems.Count - Holders.EmbeddedDataReader.ReadInt32(6324) Step Holders.EmbeddedDataReader.ReadInt32(6332)
                Dim item As ListViewItem = lvwLineItems.Items(i)
                item.SubItems(Holders.EmbeddedDataReader.ReadInt32(6328)).Text = order.LineItems(i).CurrentQty.ToString()
                If order.LineItems(i).IsComplete Then
                    item.BackColor = Color.PaleGreen
                End If
                totalQty += order.LineItems(i).CurrentQty
            Next
            ' Unlike the order total, this total is formatted with a format string read from the
            ' embedded strings.
            lblTotalLineItemCurrentQty.Text = totalQty.ToString(Holders.EmbeddedStringReader.ReadString(28600))
            Me.ResumeLayout()
        Else
            ' After this clear, the loop above has no rows to reach until the line item rows are
            ' loaded again.
            lvwLineItems.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the in-progress grid with one PackageLocationView per key/value pair from
    ''' GetInProcessStatusList. There is no Nothing check on _shippingManager, so a manager must
    ''' exist before this is called.
    ''' </summary>
    Private Sub LoadPackageLocations()
        ' A Static local in an instance method keeps its value between calls on the same form.
        ' When its first value is nonzero, the column setup runs and the flag is then overwritten
        ' from the embedded data, and that second value decides whether the columns are rebuilt on
        ' later calls.
        Static _initialized As Boolean = Holders.EmbeddedDataReader.ReadInt32(6344) <> 0
        If _initialized Then
            _initialized = Holders.EmbeddedDataReader.ReadInt32(6356) <> 0
            ' Clearing before AddRange keeps columns from doubling whenever the setup block runs
            ' again.
            dgvInProgressStatus.Columns.Clear()
            dgvInProgressStatus.Columns.AddRange(PackageLocationView.GetDataGridViewColumns())
        End If
        Dim locations As List(Of PackageLocationView)
        Dim statusList As List(Of KeyValuePair(Of String, DataTypes.PackageDetail)) = _shippingManager.GetInProcessStatusList()
        locations = New List(Of PackageLocationView)
        For Each entry As KeyValuePair(Of String, DataTypes.PackageDetail) In statusList
            locations.Add(New PackageLocationView(entry.Key, entry.Value))
        Next
        ' A plain List raises no change notifications, so the grid shows a snapshot that only
        ' changes when this method runs again.
        dgvInProgressStatus.DataSource = locations
    End Sub

    ''' <summary>
    ''' Resets _currentIndex to an embedded value, blanks the order and line item labels and empties
    ''' both list views. Refresh then repaints at once instead of waiting for the next paint
    ''' message.
    ''' </summary>
    Private Sub ResetDisplay()
        _currentIndex = Holders.EmbeddedDataReader.ReadInt32(6360)
        lblLoadOrderStatus.Text = Nothing
        lblLineItemsDocNumValue.Text = Nothing
        lvwOrders.Items.Clear()
        lblTotalOrderExpQty.Text = Nothing
        lblTotalOrderCurrentQty.Text = Nothing
        lvwLineItems.Items.Clear()
        lblTotalLineItemCurrentQty.Text = Nothing
        lblTotalLineItemExpQty.Text = Nothing
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Setting all four properties in one call makes each state branch below state every property
    ''' of a button.
    ''' </summary>
    Private Sub ConfigureButton(button As System.Windows.Forms.Button, visible As Boolean, enabled As Boolean, image As System.Drawing.Image, caption As String)
        button.Visible = visible
        button.Enabled = enabled
        button.Image = image
        button.Text = caption
    End Sub

    ''' <summary>
    ''' The first Select sets the status label and the second sets the four buttons. A State value
    ''' matched by neither Select leaves the label and buttons as they were, and there is no Nothing
    ''' check on _shippingManager.
    ''' </summary>
    Private Sub UpdateStateDisplay()
        Select Case _shippingManager.State
            Case ShippingManager.RunStates.Initializing
                lblStatus.Text = Holders.EmbeddedStringReader.ReadString(28611)
                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = Color.Yellow
            Case ShippingManager.RunStates.Stopped
                lblStatus.Text = Holders.EmbeddedStringReader.ReadString(28626)
                lblStatus.ForeColor = Color.White
                lblStatus.BackColor = Color.Red
            Case ShippingManager.RunStates.Running
                lblStatus.Text = Holders.EmbeddedStringReader.ReadString(28641)
                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = Color.LimeGreen
            Case ShippingManager.RunStates.Paused
                lblStatus.Text = Holders.EmbeddedStringReader.ReadString(28656)
                lblStatus.ForeColor = Color.Black
                lblStatus.BackColor = Color.Orange
            Case ShippingManager.RunStates.Complete
                lblStatus.Text = Holders.EmbeddedStringReader.ReadString(28669)
                lblStatus.ForeColor = Color.White
                lblStatus.BackColor = Color.Blue
        End Select
        Select Case _shippingManager.State
            Case ShippingManager.RunStates.Initializing
                ConfigureButton(btnStartStop, Holders.EmbeddedDataReader.ReadInt32(6364) <> 0, Holders.EmbeddedDataReader.ReadInt32(6368) <> 0, Holders.Images.StartGreen, Holders.EmbeddedStringReader.ReadString(19606))
                ConfigureButton(btnPauseResume, Holders.EmbeddedDataReader.ReadInt32(6372) <> 0, Holders.EmbeddedDataReader.ReadInt32(6376) <> 0, Holders.Images.PauseBlue, Holders.EmbeddedStringReader.ReadString(22683))
                ConfigureButton(btnSkipLineItem, Holders.EmbeddedDataReader.ReadInt32(6380) <> 0, Holders.EmbeddedDataReader.ReadInt32(6384) <> 0, Holders.Images.SkipBlue, Holders.EmbeddedStringReader.ReadString(28686))
                ConfigureButton(btnPrintLastLabel, Holders.EmbeddedDataReader.ReadInt32(6388) <> 0, Holders.EmbeddedDataReader.ReadInt32(6392) <> 0, Holders.Images.printer, "")
            ' Complete and Stopped share one layout, where the print button is enabled only when
            ' CanPrintLastLabel is true.
            Case ShippingManager.RunStates.Complete, ShippingManager.RunStates.Stopped
                ConfigureButton(btnStartStop, Holders.EmbeddedDataReader.ReadInt32(6396) <> 0, Holders.EmbeddedDataReader.ReadInt32(6400) <> 0, Holders.Images.StartGreen, Holders.EmbeddedStringReader.ReadString(19606))
                ConfigureButton(btnPauseResume, Holders.EmbeddedDataReader.ReadInt32(6404) <> 0, Holders.EmbeddedDataReader.ReadInt32(6408) <> 0, Holders.Images.PauseBlue, Holders.EmbeddedStringReader.ReadString(22683))
                ConfigureButton(btnSkipLineItem, Holders.EmbeddedDataReader.ReadInt32(6412) <> 0, Holders.EmbeddedDataReader.ReadInt32(6416) <> 0, Holders.Images.SkipBlue, Holders.EmbeddedStringReader.ReadString(28686))
                ConfigureButton(btnPrintLastLabel, Holders.EmbeddedDataReader.ReadInt32(6420) <> 0, _shippingManager.CanPrintLastLabel, Holders.Images.printer, "")
            Case ShippingManager.RunStates.Running
                ' Running and Paused both give btnStartStop the StopRed image and the same
                ' caption. Paused alone gives btnPauseResume the StartGreen image and another
                ' caption, and takes skip and print enabling from CanSkipLineItem and
                ' CanPrintLastLabel.
                ConfigureButton(btnStartStop, Holders.EmbeddedDataReader.ReadInt32(6424) <> 0, Holders.EmbeddedDataReader.ReadInt32(6428) <> 0, Holders.Images.StopRed, Holders.EmbeddedStringReader.ReadString(28709))
                ConfigureButton(btnPauseResume, Holders.EmbeddedDataReader.ReadInt32(6432) <> 0, Holders.EmbeddedDataReader.ReadInt32(6436) <> 0, Holders.Images.PauseBlue, Holders.EmbeddedStringReader.ReadString(22683))
                ConfigureButton(btnSkipLineItem, Holders.EmbeddedDataReader.ReadInt32(6440) <> 0, Holders.EmbeddedDataReader.ReadInt32(6444) <> 0, Holders.Images.SkipBlue, Holders.EmbeddedStringReader.ReadString(28686))
                ConfigureButton(btnPrintLastLabel, Holders.EmbeddedDataReader.ReadInt32(6448) <> 0, Holders.EmbeddedDataReader.ReadInt32(6452) <> 0, Holders.Images.printer, "")
            Case ShippingManager.RunStates.Paused
                ConfigureButton(btnStartStop, Holders.EmbeddedDataReader.ReadInt32(6456) <> 0, Holders.EmbeddedDataReader.ReadInt32(6460) <> 0, Holders.Images.StopRed, Holders.EmbeddedStringReader.ReadString(28709))
                ConfigureButton(btnPauseResume, Holders.EmbeddedDataReader.ReadInt32(6464) <> 0, Holders.EmbeddedDataReader.ReadInt32(6468) <> 0, Holders.Images.StartGreen, Holders.EmbeddedStringReader.ReadString(28720))
                ConfigureButton(btnSkipLineItem, Holders.EmbeddedDataReader.ReadInt32(6472) <> 0, _shippingManager.CanSkipLineItem, Holders.Images.SkipBlue, Holders.EmbeddedStringReader.ReadString(28686))
                ConfigureButton(btnPrintLastLabel, Holders.EmbeddedDataReader.ReadInt32(6476) <> 0, _shippingManager.CanPrintLastLabel, Holders.Images.printer, "")
        End Select
    End Sub

End Class
