Imports Holders

Partial Public Class frmMain
    Inherits Form

#Region " Class Level Variables "

#End Region

#Region " Methods "

    Private Sub EnsureDatabaseOpen()
        If Not _database.IsOpen Then
            _database.OpenDatabase(My.Settings.DBConnectionString, 30)
        End If

        ' Runs even when the connection was already open, so the status display is refreshed on
        ' every call.
        UpdateDatabaseStatus()
    End Sub

    Private Sub ShowMessage(ByVal title As String, ByVal message As String)
        ShowMessages(title, New List(Of String)(New String() {message}))
    End Sub

    Private Sub ShowMessages(ByVal title As String, ByVal messages As List(Of String))
        ' A Nothing or empty list still shows one box, captioned with the title alone, so the user
        ' always gets a prompt.
        If messages IsNot Nothing AndAlso messages.Count > 0 Then
            For i As Integer = 0 To messages.Count - 1
                Dim msg As String = messages(i)
                ' The title can hold {0} and {1} placeholders for position and total, so the third
                ' of five messages gets 3 and 5.
                Dim caption As String = String.Format(title & "", i + 1, messages.Count)
                NorthernApex.Windows.Forms.BigMessageBox.Show(msg, _
                                                              caption, _
                                                              MessageBoxButtons.OK, _
                                                              MessageBoxIcon.Information, _
                                                              MessageBoxDefaultButton.Button1, _
                                                              0)
            Next
        Else
            NorthernApex.Windows.Forms.BigMessageBox.Show("", _
                                                          title, _
                                                          MessageBoxButtons.OK, _
                                                          MessageBoxIcon.Information, _
                                                          MessageBoxDefaultButton.Button1, _
                                                          0)
        End If
    End Sub

    Private Sub OnTimerTick()
        ' Static keeps the counter between ticks, and Mod 60 wraps it back to zero on every 60th
        ' tick.
        Static _labelIndex As Integer = 0

        _labelIndex = (_labelIndex + 1) Mod 60
        ' The reconnect is only tried on every 60th tick, not on each tick, and only while the
        ' connection is closed.
        If _labelIndex = 0 AndAlso Not _database.IsOpen Then
            EnsureDatabaseOpen()
        End If

        UpdateClock()
    End Sub

    ''' <summary>
    ''' Use to handle the shipping manager state changed event when it occurs.
    ''' </summary>
    Private Sub OnStateChanged(ByVal shipMgr As ShippingManager, _
                               ByVal state As ShippingManager.RunStates)

        Try
            ' Events can arrive on a worker thread. BeginInvoke queues this same handler on the UI
            ' thread without waiting, and Exit Sub stops the worker-thread pass from touching
            ' controls.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ShippingManager.StateChangeDelegate(AddressOf OnStateChanged), _
                   New Object() {shipMgr, state})
                Exit Sub
            End If

            'Update the UI to show the current state
            UpdateStateDisplay()

            Select Case state
                Case ShippingManager.RunStates.Initializing
                    'Do Nothing Here.

                Case ShippingManager.RunStates.Complete, ShippingManager.RunStates.Stopped
                    ' This is read from the manager when the queued call runs, which can be later
                    ' than the moment the state changed.
                    Dim shortOrderQty As Integer = _shippingManager.NumOrdersShort

                    'If the order is short, void it out
                    If shortOrderQty > 0 Then
                        'Void out all unprocessed pallets that hasnt been shipped
                        For Each pallet As DataTypes.PackageDetail In _shippingManager.UnprocessedPackages
                            ' Only packages whose order uses ConnectShip are voided through the
                            ' drop-ship manager. Other unprocessed packages are left as they are.
                            If pallet.Order.UseConnectShip Then
                                _dropShipManager.VoidPackage(pallet.SC, pallet.MSN, Nothing)
                            End If
                        Next

                        Dim msg, caption As String
                        ' The wording depends on whether there is a single order, exactly one
                        ' short order, or several short orders.
                        If _shippingManager.OrderCount = 1 Then
                            msg = ""
                            caption = ""
                        ElseIf shortOrderQty = 1 Then
                            msg = ""
                            caption = ""
                        Else
                            msg = shortOrderQty.ToString() & ""
                            caption = shortOrderQty.ToString() & ""
                        End If

                        ' Force-complete is only sent after the user answers Yes. It then goes to
                        ' every order in OrderList, not only the short ones.
                        If NorthernApex.Windows.Forms.BigMessageBox.Show(msg, _
                                                                         caption, _
                                                                         MessageBoxButtons.YesNo, _
                                                                         MessageBoxIcon.Question, _
                                                                         MessageBoxDefaultButton.Button1, _
                                                                         0) = DialogResult.Yes Then
                            For Each order As DataTypes.OrderDetail In _shippingManager.OrderList
                                Dim lineText As String = GetLineLabelText() & ""
                                Dim timeStamp As String = Date.Now.ToString("")
                                Dim output As Boolean = _sapAii.SendForceCompleteToSAP(lineText, timeStamp, order.DocNum)
                            Next
                        End If
                    End If

                Case ShippingManager.RunStates.Running
                    'Do Nothing for now.

                Case ShippingManager.RunStates.Paused
                    btnPrintLastLabel.Visible = True

                    ' The warning box is only shown when the manager supplies a pause message.
                    If _shippingManager.PauseMessage IsNot Nothing Then
                        NorthernApex.Windows.Forms.BigMessageBox.Show(_shippingManager.PauseMessage, _
                                                                      "Shipment Paused", _
                                                                      MessageBoxButtons.OK, _
                                                                      MessageBoxIcon.Warning, _
                                                                      MessageBoxDefaultButton.Button1, _
                                                                      0)
                    End If

            End Select

        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failure while handling one state change
            ' does not end the UI-thread call.
            AppStartup.WriteLogEntry("Error Handling Shipping Manager Status Changes:" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Use to handle the shipping manager status changed event when it occurs.
    ''' </summary>
    Private Sub OnStatusChanged(ByVal shipMgr As ShippingManager)

        Try
            'If I am called from another thread then call back into this
            'thread to refresh the status
            If InvokeRequired Then
                Me.BeginInvoke(New ShippingManager.StatusChangeDelegate(AddressOf OnStatusChanged), _
                                New Object() {shipMgr})
                Exit Sub
            End If

            'If we get here then we can assume all is well and update UI
            RefreshOrderDetails()
            RefreshSelectedOrder()
            LoadPackageLocations()
        Catch ex As Exception
            AppStartup.WriteLogEntry("" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Use to handle the shipping manager package complete event when it occurs.
    ''' </summary>
    Private Sub OnPackageComplete(ByVal shipMgr As ShippingManager, _
                                  ByVal pall As DataTypes.PackageDetail)

        'If I am called from another thread then call back into this
        'thread to refresh the status
        If pall Is Nothing Then Exit Sub
        ' A Nothing package is dropped before marshaling, so no empty call is ever queued to the
        ' UI thread.
        Dim fnText As String
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ShippingManager.PackageCompleteDelegate(AddressOf OnPackageComplete), _
               New Object() {shipMgr, pall})
                Exit Sub
            End If


            ' The same line text is used for the SAP load message and for both tag database writes
            ' below.
            fnText = GetLineLabelText() & ""

            'Don't send to SAP if AII is disabled.
            If Not My.Settings.DisableAII Then
                ClearStatusDisplays()
                Dim qty As String = CStr(IIf(pall.IsRFIDEnabled, "", ""))

                Dim output As Boolean = _
                    _sapAii.SendLoadToSAP(qty, fnText, pall.ObsId, pall.DocNum, _
                                          pall.SGTIN96Value, pall.SSCC96Value, pall.TrackingNum)
            Else
                ' With AII disabled, a fixed successful reply (MessageId 9999, MessageNum 999) is
                ' passed straight to the shipping manager, so it goes on as if SAP had answered.
                Dim replyInfo As New SAPAIIControl.SAPReplyInfo
                replyInfo.MessageId = "9999"
                replyInfo.MessageNum = 999
                replyInfo.Message = "Successful Shipment"

                'Fake a reply from SAP for standalone operation.
                _shippingManager.ReplyFromSAP(replyInfo)
            End If


            'If RFID is Enabled then Update Local Tag to Connect Status along with Activity Indicator.
            If pall.IsRFIDEnabled Then
                ' The tag status update and the activity log run whether or not AII is disabled,
                ' but only for RFID-enabled packages.
                _database.UpdateTagStatus(pall.SGTIN96Value, fnText)
                _database.LogTagActivity(pall.SGTIN96Value, _sapAii.PMLSensorId, fnText, _
                                         pall.ObsId)

            End If
        Catch ex As Exception
            AppStartup.WriteLogEntry("" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Use to handle the printer status changed event when it occurs.
    ''' </summary>
    Private Sub OnPrinterStatusChanged(ByVal printer As PrinterControl, _
                                       ByVal printerConnected As Boolean)

        Try
            'If I am called from another thread then call back into this
            'thread to refresh the status
            If InvokeRequired Then
                Me.BeginInvoke(New PrinterControl.StatusChangedDelegate(AddressOf OnPrinterStatusChanged), _
                                New Object() {printer, printerConnected})
                Exit Sub
            End If

            'If we get here then we can assume all is well and update UI
            UpdatePrinterStatus()

        Catch ex As Exception
            AppStartup.WriteLogEntry("" & ex.Message)
        End Try
    End Sub

    Private Sub OnReaderTaskChanged(ByVal reader As XR400Control, _
                                    ByVal task As XR400Control.ReaderTask)

        Try
            'If I am called from another thread then call back into this
            'thread to refresh the status
            If InvokeRequired Then
                Me.BeginInvoke(New XR400Control.StatusChangeDelegate(AddressOf OnReaderTaskChanged), _
                                New Object() {reader, task})
                Exit Sub
            End If
            'If we get here then we can assume all is well and update UI
            UpdateReaderStatus()
        Catch ex As Exception
            AppStartup.WriteLogEntry("" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Use to handle the RFID reader status changed event when it occurs.
    ''' </summary>
    Private Sub OnReaderStatusChanged(ByVal reader As XR400Control, _
                                      ByVal tagList As Boolean(), _
                                      ByVal msbList As Boolean())

        Try
            'If I am called from another thread then call back into this
            'thread to refresh the status
            If InvokeRequired Then
                Me.BeginInvoke(New XR400Control.ReaderStatusChangeDelegate(AddressOf OnReaderStatusChanged), _
                                New Object() {reader, tagList, msbList})
                Exit Sub
            End If

            ' The antenna settings are applied before the status refresh, so the refreshed display
            ' shows the new tag and MSB lists.
            ApplyAntennaSettings(tagList, msbList)
            'If we get here then we can assume all is well and update UI
            UpdateReaderStatus()

        Catch ex As Exception
            AppStartup.WriteLogEntry("" & ex.Message)
        End Try

    End Sub

#End Region

End Class
