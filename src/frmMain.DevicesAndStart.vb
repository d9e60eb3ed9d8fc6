' Sets up and tears down the form's devices and service links, and runs the operator's
' start-of-shipping flow. InitializeDevices gets the shared delivery, database, ping, AII and
' shipping-manager instances. It creates the reader, printers and digital IO, attaches the form's
' handlers, starts each one, and then hands the reader, printers and IO to the shipping manager.
' ShutdownDevices detaches and stops them in roughly reverse order. StartShipping checks readiness
' through CheckReadiness, fetches each entered delivery, checks it against the ShippingOptions
' mode, merges the orders into one list and starts the shipping manager.
Imports RenleTro
Imports RenleTro.Windows.Forms
Imports Holders

Partial Public Class frmMain
    Inherits Form

    Private Sub InitializeDevices()
        _sapDelivery = SAPDelivery.GetInstance
        ' The hard-drive save flag is copied from settings onto the delivery singleton when
        ' devices come up.
        _sapDelivery.SaveDelInfoToHD = SettingsModule.Settings.SaveDeliveryToHDrive

        _database = DBManager.GetInstance

        _sapPingControl = SAPPingControl.GetInstance
        ' The handler is attached before Start, so status changes raised once pinging begins reach
        ' the form.
        AddHandler _sapPingControl.StatusChanged, AddressOf OnPingStatusChanged
        _sapPingControl.Start()

        _readerControl = New XR400Control(SettingsModule.Settings.RFIDIP, SettingsModule.Settings.RFIDPort, XR400Control.TagType.XR400, XR400Control.ReadTriggerControl.Off, XR400Control.FilterControl.Off)
        ' The antenna configuration is assigned before Start, so the reader begins running with
        ' the configured power and sensitivity settings.
        _readerControl.AntConfiguration = New RfidReader.AntennaConfiguration(SettingsModule.Settings.RFIDReadPower, SettingsModule.Settings.ReadSensitivity, SettingsModule.Settings.RFIDEnvironment, SettingsModule.Settings.WriteSensitivity, 2)
        AddHandler _readerControl.StatusChange, AddressOf OnReaderTaskChanged
        AddHandler _readerControl.ReaderStatusChange, AddressOf OnReaderStatusChanged
        _readerControl.Start()

        ' All three printer objects are always created, so ShippingManager.Initialize and
        ' ShutdownDevices get non-null references. Only the printers enabled by settings get a
        ' port and are started.
        _primaryPrinter = New PrinterControl
        _secondaryPrinter = New PrinterControl

        _directShipPrinter = New PrinterControl

        If (SettingsModule.Settings.UseDirectShipOnly = False) Then
            Dim topAppOk As Boolean = _primaryPrinter.SetCommPort(SettingsModule.Settings.TopAppSerialPortName, SettingsModule.Settings.PrinterAllowableVariance)
            AddHandler _primaryPrinter.StatusChanged, AddressOf OnPrinterStatusChanged
            _primaryPrinter.Start()
            If (SettingsModule.Settings.UseDualHeadedPrinter = True) Then
                Dim bottomAppOk As Boolean = _secondaryPrinter.SetCommPort(SettingsModule.Settings.BottomAppSerialPortName, SettingsModule.Settings.PrinterAllowableVariance)

                AddHandler _secondaryPrinter.StatusChanged, AddressOf OnPrinterStatusChanged
                _secondaryPrinter.Start()
            End If
        End If

        ' The direct-ship printer is configured and started whatever the shipping settings are.
        Dim directShipOK As Boolean = _directShipPrinter.SetCommPort(SettingsModule.Settings.DirectShipPrinterPort, SettingsModule.Settings.PrinterAllowableVariance)
        AddHandler _directShipPrinter.StatusChanged, AddressOf OnPrinterStatusChanged
        _directShipPrinter.Start()

        _sapAii = SAPAIIControl.GetInstance
        ' The sensor id is set from the line label before the listener starts.
        _sapAii.PMLSensorId = BuildLineLabelText()
        AddHandler _sapAii.ObservationSentToSAP, AddressOf OnObservationSentToSap
        AddHandler _sapAii.ReplyReceivedFromSAP, AddressOf OnReplyReceivedFromSap
        _sapAii.StartAIIListener()

        _digitalIo = New DIOControl()
        _digitalIo.SetIPAddress(SettingsModule.Settings.PLCIP)
        AddHandler _digitalIo.ConnectionStateChanged, AddressOf OnConnectionStateChanged
        AddHandler _digitalIo.InputsChanged, AddressOf OnInputsChanged
        AddHandler _digitalIo.OutputsChanged, AddressOf OnOutputsChanged
        ' Outputs are cleared to 0 before Start, so the IO begins with every output off. Shutdown
        ' clears them again before stopping.
        _digitalIo.SetAllOutputs(0)
        _digitalIo.Start()

        _shippingManager = ShippingManager.GetInstance
        AddHandler _shippingManager.StateChange, AddressOf OnStateChanged
        AddHandler _shippingManager.StatusChange, AddressOf OnStatusChanged
        AddHandler _shippingManager.PackageComplete, AddressOf OnPackageComplete
        ' This must run after the reader, printers and IO exist and have been started, because the
        ' shipping manager receives them here.
        _shippingManager.Initialize(_readerControl, _primaryPrinter, _secondaryPrinter, _directShipPrinter, _digitalIo)

        _dropShipManager = New DropShipManager
        ' Whether this succeeded is checked later through IsInitialized in CheckReadiness, which
        ' blocks a start if initialization failed.
        Dim dsOK As Boolean = _dropShipManager.Initialize
    End Sub

    Private Sub ShutdownDevices()

        ' The managers stop first so they are no longer driving the devices when the devices stop.
        ' The database closes last.
        _dropShipManager.Shutdown()

        RemoveHandler _shippingManager.StateChange, AddressOf OnStateChanged
        RemoveHandler _shippingManager.StatusChange, AddressOf OnStatusChanged
        RemoveHandler _shippingManager.PackageComplete, AddressOf OnPackageComplete
        _shippingManager.Shutdown()

        RemoveHandler _sapAii.ObservationSentToSAP, AddressOf OnObservationSentToSap
        RemoveHandler _sapAii.ReplyReceivedFromSAP, AddressOf OnReplyReceivedFromSap
        _sapAii.StopAIIListener()

        RemoveHandler _digitalIo.ConnectionStateChanged, AddressOf OnConnectionStateChanged
        RemoveHandler _digitalIo.InputsChanged, AddressOf OnInputsChanged
        RemoveHandler _digitalIo.OutputsChanged, AddressOf OnOutputsChanged
        _digitalIo.SetAllOutputs(0)
        _digitalIo.Stop()

        Try
            ' Settings are read again here, so only the printers that the current settings enable
            ' get stopped. Changing UseDirectShipOnly or UseDualHeadedPrinter between startup and
            ' shutdown changes which printers are stopped.
            If (SettingsModule.Settings.UseDirectShipOnly = False) Then
                RemoveHandler _primaryPrinter.StatusChanged, AddressOf OnPrinterStatusChanged
                _primaryPrinter.Stop()
                If (SettingsModule.Settings.UseDualHeadedPrinter = True) Then
                    RemoveHandler _secondaryPrinter.StatusChanged, AddressOf OnPrinterStatusChanged
                    _secondaryPrinter.Stop()
                End If
            End If

            RemoveHandler _directShipPrinter.StatusChanged, AddressOf OnPrinterStatusChanged
            _directShipPrinter.Stop()
        Catch ex As Exception
            Dim E As Exception = ex
            ' The exception is logged and not rethrown, so the reader, ping and database shutdown
            ' below still run.
            ErrorLog.Log()
        End Try

        RemoveHandler _readerControl.StatusChange, AddressOf OnReaderTaskChanged
        RemoveHandler _readerControl.ReaderStatusChange, AddressOf OnReaderStatusChanged
        _readerControl.Stop()

        _sapPingControl.Stop()
        _database.CloseDatabase()
    End Sub

    ''' <summary>
    ''' ShippingOptions 0 means standard shipping only and 1 ConnectShip only. Any other value is
    ''' neither, so the per-order mode checks in StartShipping reject nothing.
    ''' </summary>
    Private ReadOnly Property IsConnectShipEnabled() As Boolean
        Get
            Return (SettingsModule.Settings.ShippingOptions = 0)
        End Get
    End Property

    Private ReadOnly Property IsManualShipMode() As Boolean
        Get
            ' Returns True only for ShippingOptions 1. StartShipping uses it to reject orders
            ' whose UseConnectShip is False.
            Return (SettingsModule.Settings.ShippingOptions = 1)
        End Get
    End Property

    Private Sub StartShipping()
        ' Refuses a second start while a run is active. The operator must stop the current run
        ' first.
        If (_shippingManager.IsActive) Then
            BigMessageBox.Show("The shipping process is already active. To start, first click the STOP button", _
                               "Shipping Active", _
                               MessageBoxButtons.OK, _
                               MessageBoxIcon.Information, _
                               MessageBoxDefaultButton.Button1, _
                               MessageBoxOptions.DefaultDesktopOnly)
            Return
        End If

        Dim canstart As Boolean
        Dim msg As String = Nothing
        canstart = CheckReadiness(msg)

        If (canstart = False) Then
            BigMessageBox.Show("The shipping system is not ready to start. " & msg & ".", _
                               "Cannot Start", _
                               MessageBoxButtons.OK, _
                               MessageBoxIcon.Exclamation, _
                               MessageBoxDefaultButton.Button1, _
                               MessageBoxOptions.DefaultDesktopOnly)

            Return
        End If

        BigMessageBox.Show("Please wait while the system retrieves orders.", _
                           "Processing Orders", _
                           MessageBoxButtons.OK, _
                           MessageBoxIcon.Information, _
                           MessageBoxDefaultButton.Button1, _
                           MessageBoxOptions.DefaultDesktopOnly)

        ' A Nothing or empty list returns before any order is fetched, and the display is left
        ' unchanged.
        Dim frmDelID As List(Of String) = PromptDocNums()
        If (frmDelID Is Nothing) Then
            Return
        End If

        If (frmDelID.Count = 0) Then
            Return
        End If

        Dim allowMulti As Boolean = True
        Dim allOrders As List(Of DataTypes.OrderDetail) = New List(Of DataTypes.OrderDetail)

        Dim fp As New frmProgress
        Dim totalPercent As Integer = 0
        For Each sap As String In frmDelID
            ' The progress figure grows by TOTAL_STEP_PERCENT for each document. For example, if
            ' the step were 10 and three documents were entered, the bar would show 10, 20 and
            ' then 30.
            totalPercent += frmProgress.TOTAL_STEP_PERCENT

            fp.Show("Retrieving Order " & sap, "Order Retrieval", totalPercent, frmDelID.Count)
            ResetDisplay()

            Me.Refresh()
            Dim dd As DataTypes.DeliveryDocument = FetchDeliveryDocument(sap)

            ' A delivery that cannot be fetched aborts the whole start. Orders already gathered
            ' are discarded and the shipping manager is never started.
            If (dd Is Nothing) Then
                Me.Refresh()
                fp.Hide()
                Return
            End If

            Dim currOrder As DataTypes.OrderDetail = BuildOrderDetail(dd)

            ' Unlike a failed fetch, an order that cannot be built is only skipped. An error is
            ' shown and the loop moves to the next document.
            If (currOrder Is Nothing) Then
                Me.Refresh()
                Dim mymsg As String = String.Format(My.Resources.frmMain_ErrCannotFindSAP, sap, "to shipping list")

                BigMessageBox.Show(mymsg, "SAP Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)

                Continue For
            End If

            ' With ShippingOptions 1, an order whose UseConnectShip is False aborts the start.
            ' With ShippingOptions 0, an order whose UseConnectShip is True aborts it. With any
            ' other value, for example 2, both kinds of order pass.
            If (currOrder.UseConnectShip = False) Then
                If (IsManualShipMode) Then
                    Me.Refresh()
                    fp.Hide()
                    Dim mymsg As String = String.Format(My.Resources.frmMain_ErrOrderDocNotInDirect, currOrder.DocNum)
                    BigMessageBox.Show(mymsg, My.Resources.Main_DirectShipFieldNameError, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                    Return
                End If
            Else
                If (IsConnectShipEnabled) Then
                    Me.Refresh()
                    fp.Hide()
                    Dim myMsg As String = String.Format(My.Resources.frmMain_ErrOrderDocInDirectOnly, currOrder.DocNum)
                    BigMessageBox.Show(myMsg, My.Resources.Main_DirectShipFieldNameError, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, _
                                       MessageBoxOptions.DefaultDesktopOnly)
                    Return
                End If
            End If

            ' allowMulti starts True. A single order that forces load order or has non-RFID line
            ' items switches it off for the whole batch.
            If (currOrder.ForceLoadInOrder = True) Then
                allowMulti = False
            End If
            If (currOrder.HasNonRFIDEnabledLineItems = True) Then
                allowMulti = False
            End If
            ' Each accepted order is merged into the combined list through the shared helper
            ' before the next document is fetched.
            ShippingManager.amendWithSAPData(allOrders, currOrder)
        Next

        fp.Hide()

        ' The manager receives every accepted order at once. The display is then reloaded and the
        ' first row selected.
        Dim retval As Boolean = _shippingManager.Start(allOrders, allowMulti)
        pnlLabelViewer.Hide()

        LoadOrders()

        SetSelectedIndex(0)
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order, and the first one that fails sets reason and returns False.
    ''' For example, LineNum 0 is reported even when the database is also closed. On success reason
    ''' is set to Nothing.
    ''' </summary>
    Private Function CheckReadiness(Optional ByRef reason As String = Nothing) As Boolean
        If (SettingsModule.Settings.LineNum <= 0) Then
            reason = String.Format(My.Resources.frmMain_ErrLineNumMissing, SettingsModule.Settings.LineNum)
            Return False
        End If

        If (_database.IsOpen = False) Then
            reason = My.Resources.MainMain_DatabaseNotConf
            Return False
        End If

        If (_sapPingControl.Status = False) Then
            reason = My.Resources.frmMain_SAPNotResp
            Return False
        End If

        ' This is the shipping manager's own readiness, which depends on the devices passed to it
        ' in InitializeDevices.
        If (_shippingManager.IsReady = False) Then
            reason = My.Resources.frmMain_CheckLightstacks
            Return False
        End If

        If (_dropShipManager.IsInitialized = False) Then
            reason = My.Resources.frmMain_ErrWarehouseNotInit
            Return False
        End If

        reason = Nothing
        Return True
    End Function

End Class
