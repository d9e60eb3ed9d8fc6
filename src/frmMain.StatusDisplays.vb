' Refreshes the main form's status strip from the state of the RFID reader, the printers, the
' digital I/O unit, the database and the SAP ping check, and shows the current time. It also
' copies antenna flags into the shared settings, builds the line label text and resets the SAP
' transmit and receive displays. Each update method reads a device or manager field on the form or
' a value in SettingsModule.Settings, then writes text, tooltip, colour and icon to one status
' label. Black with the That image marks a good state, and red with the XButton image marks a
' problem.
Imports Holders

Partial Public Class frmMain
    Inherits Form

#Region "Member Variables"
    'Readers
    'Controlled Devices
    'Managers
    'Status Screen Controls

#End Region

#Region "Main Form Event Methods"
#Region "Methods - Private"
    ''' <summary>
    ''' Shows the reader's current task on the RFID status label. There is no Case Else, so a task
    ''' other than these four leaves the label showing whatever it showed before.
    ''' </summary>
    Private Sub UpdateReaderStatus()

        Select Case Me._readerControl.CurrentTask
            Case XR400Control.ReaderTask.TagRead
                Me.tsslRFIDStatus.Text = EmbeddedStringReader.ReadString(28735)
                Me.tsslRFIDStatus.ForeColor = Color.Black
                Me.tsslRFIDStatus.Image = My.Resources.That
            Case XR400Control.ReaderTask.TagWrite
                Me.tsslRFIDStatus.Text = EmbeddedStringReader.ReadString(28754)
                Me.tsslRFIDStatus.ForeColor = Color.Black
                Me.tsslRFIDStatus.Image = My.Resources.That
            Case XR400Control.ReaderTask.SystemFunctions
                Me.tsslRFIDStatus.Text = EmbeddedStringReader.ReadString(28779)
                Me.tsslRFIDStatus.ForeColor = Color.Black
                Me.tsslRFIDStatus.Image = My.Resources.Settings
            ' Shutdown is the only reader task shown in red with the XButton image.
            Case XR400Control.ReaderTask.Shutdown
                Me.tsslRFIDStatus.Text = EmbeddedStringReader.ReadString(28798)
                Me.tsslRFIDStatus.ForeColor = Color.Red
                Me.tsslRFIDStatus.Image = My.Resources.XButton
        End Select

    End Sub

    ''' <summary>
    ''' Copies the two flag arrays into the settings, with index 0 to 3 mapped to antennas 1 to 4.
    ''' Each array needs at least four elements, and any extra elements are ignored. A shorter array
    ''' throws partway through, and the assignments already made stay in place. For example, a
    ''' two-element dbActive sets Antenna1Active and Antenna2Active, then throws at index 2 before
    ''' any Combined flag is written.
    ''' </summary>
    Private Sub ApplyAntennaSettings(ByVal dbActive As Boolean(), ByVal dbCombined As Boolean())

        SettingsModule.Settings.Antenna1Active = dbActive(0)
        SettingsModule.Settings.Antenna2Active = dbActive(1)
        SettingsModule.Settings.Antenna3Active = dbActive(2)
        SettingsModule.Settings.Antenna4Active = dbActive(3)
        SettingsModule.Settings.Antenna1Combined = dbCombined(0)
        SettingsModule.Settings.Antenna2Combined = dbCombined(1)
        SettingsModule.Settings.Antenna3Combined = dbCombined(2)
        SettingsModule.Settings.Antenna4Combined = dbCombined(3)

    End Sub

    Private Sub UpdatePrinterStatus()

        ' When direct ship only is set, the label reports just the direct ship printer, and the
        ' primary and secondary printers are not consulted at all.
        If (SettingsModule.Settings.UseDirectShipOnly) Then
            'We are using a directship printer for everthing
            If (Me._directShipPrinter.IsConnected) Then
                'We have connected to the directship printer
                Me.tsslPrinterStatus.Text = EmbeddedStringReader.ReadString(20112)
                ' The port name is passed into the tooltip format so the user can see which port
                ' the printer is on.
                Me.tsslPrinterStatus.ToolTipText = String.Format(EmbeddedStringReader.ReadString(28823), Me._directShipPrinter.PortName)
                Me.tsslPrinterStatus.ForeColor = Color.Black
                Me.tsslPrinterStatus.Image = My.Resources.That
            ElseIf (Me._directShipPrinter.IsPortOpen) Then
                'We have opened the port, but not connected
                Me.tsslPrinterStatus.Text = EmbeddedStringReader.ReadString(20112)
                Me.tsslPrinterStatus.ToolTipText = String.Format(EmbeddedStringReader.ReadString(28860))
                Me.tsslPrinterStatus.ForeColor = Color.Red
                Me.tsslPrinterStatus.Image = My.Resources.XButton
            Else
                'We have not opened the port
                Me.tsslPrinterStatus.Text = EmbeddedStringReader.ReadString(20112)
                Me.tsslPrinterStatus.ToolTipText = String.Format(EmbeddedStringReader.ReadString(28899), Me._directShipPrinter.PortName)
                Me.tsslPrinterStatus.ForeColor = Color.Red
                Me.tsslPrinterStatus.Image = My.Resources.XButton
            End If
        Else
            'We are going to check against our regular printer, and not showing the directship
            If (Me._primaryPrinter.IsConnected) Then
                'We have connected to the non-cold printer
                Me.tsslPrinterStatus.Text = EmbeddedStringReader.ReadString(20112)
                Me.tsslPrinterStatus.ToolTipText = String.Format(EmbeddedStringReader.ReadString(28823), Me._primaryPrinter.PortName)
                Me.tsslPrinterStatus.ForeColor = Color.Black
                Me.tsslPrinterStatus.Image = My.Resources.That
            ElseIf (Me._primaryPrinter.IsPortOpen) Then
                'We have opened the non-cold printer port, but not connected
                Me.tsslPrinterStatus.Text = EmbeddedStringReader.ReadString(20112)
                Me.tsslPrinterStatus.ToolTipText = String.Format(EmbeddedStringReader.ReadString(28860))
                Me.tsslPrinterStatus.ForeColor = Color.Red
                Me.tsslPrinterStatus.Image = My.Resources.XButton
            Else
                'We are not even connected to the non-cold printer
                Me.tsslPrinterStatus.Text = EmbeddedStringReader.ReadString(20112)
                Me.tsslPrinterStatus.ToolTipText = String.Format(EmbeddedStringReader.ReadString(28899), Me._primaryPrinter.PortName)
                Me.tsslPrinterStatus.ForeColor = Color.Red
                Me.tsslPrinterStatus.Image = My.Resources.XButton
            End If
            ' This check runs after the primary printer's branch and overwrites it. A disconnected
            ' secondary printer makes the whole label red even when the primary is connected, and
            ' a connected secondary leaves the primary's result as it was.
            If (SettingsModule.Settings.UseDualHeadedPrinter) Then
                If (Not Me._secondaryPrinter.IsConnected) Then
                    'We are not connected to the cold printer
                    Me.tsslPrinterStatus.Text = EmbeddedStringReader.ReadString(20112)
                    Me.tsslPrinterStatus.ToolTipText = String.Format(EmbeddedStringReader.ReadString(28954))
                    Me.tsslPrinterStatus.ForeColor = Color.Red
                    Me.tsslPrinterStatus.Image = My.Resources.XButton
                End If
            End If

        End If

    End Sub

    Private Sub UpdateDioStatus()

        ' The label text is the same in both branches, so only the tooltip, colour and image tell
        ' connected and disconnected apart.
        If (Me._digitalIo.IsConnected) Then
            Me.tsslDigitalIOStatus.Text = EmbeddedStringReader.ReadString(20166)
            Me.tsslDigitalIOStatus.ToolTipText = EmbeddedStringReader.ReadString(29003)
            Me.tsslDigitalIOStatus.ForeColor = Color.Black
            Me.tsslDigitalIOStatus.Image = My.Resources.That
        Else
            Me.tsslDigitalIOStatus.Text = EmbeddedStringReader.ReadString(20166)
            Me.tsslDigitalIOStatus.ToolTipText = EmbeddedStringReader.ReadString(29052)
            Me.tsslDigitalIOStatus.ForeColor = Color.Red
            Me.tsslDigitalIOStatus.Image = My.Resources.XButton
        End If

    End Sub

    Private Sub UpdateDatabaseStatus()

        ' The database is treated as connected only when IsOpen is true.
        If (Me._database.IsOpen) Then
            'We have connected to the database
            Me.tsslDatabaseStatus.Text = EmbeddedStringReader.ReadString(20226)
            Me.tsslDatabaseStatus.ToolTipText = EmbeddedStringReader.ReadString(29109)
            Me.tsslDatabaseStatus.ForeColor = Color.Black
            Me.tsslDatabaseStatus.Image = My.Resources.That
        Else
            'We are not connected to the database
            Me.tsslDatabaseStatus.Text = EmbeddedStringReader.ReadString(20226)
            Me.tsslDatabaseStatus.ToolTipText = EmbeddedStringReader.ReadString(29152)
            Me.tsslDatabaseStatus.ForeColor = Color.Red
            Me.tsslDatabaseStatus.Image = My.Resources.XButton
        End If

    End Sub

    Private Sub UpdateSapStatus()

        ' Status is used as a simple up or down flag for reaching SAP.
        If (Me._sapPingControl.Status) Then
            Me.tsslSAPStatus.Text = EmbeddedStringReader.ReadString(20270)
            Me.tsslSAPStatus.ToolTipText = EmbeddedStringReader.ReadString(29203)
            Me.tsslSAPStatus.ForeColor = Color.Black
            Me.tsslSAPStatus.Image = My.Resources.That
        Else
            Me.tsslSAPStatus.Text = EmbeddedStringReader.ReadString(20270)
            Me.tsslSAPStatus.ToolTipText = EmbeddedStringReader.ReadString(29256)
            Me.tsslSAPStatus.ForeColor = Color.Red
            Me.tsslSAPStatus.Image = My.Resources.XButton
        End If

    End Sub

    Private Sub UpdateClock()

        ' Uses the current culture's default date and time format, and the label only changes when
        ' this method is called again.
        Me.tsslDateTime.Text = Date.Now.ToString()

    End Sub

    ''' <summary>
    ''' Appends the configured line number straight after a fixed prefix string, with no separator
    ''' added by this code. For example, LineNum 3 gives the prefix followed immediately by "3".
    ''' </summary>
    Private Function BuildLineLabelText() As String

        Dim lszLine As String = EmbeddedStringReader.ReadString(29317)
        Dim lszTempLine As String = SettingsModule.Settings.LineNum.ToString

        lszLine = String.Concat(lszLine, lszTempLine)

        Return lszLine

    End Function

    ''' <summary>
    ''' Delegates to BuildLineLabelText, so both return the same text.
    ''' </summary>
    Private Function GetLineLabelText() As String

        Return BuildLineLabelText()

    End Function

    ''' <summary>
    ''' Resets the SAP transmit label, receive label and last reply box to empty text, black on
    ''' white. The reset runs before the DisableAII check, so the colours are restored in either
    ''' case.
    ''' </summary>
    Private Sub ClearStatusDisplays()

        Me.lblSAPTx.Text = ""
        Me.lblSAPTx.ForeColor = Color.Black
        Me.lblSAPTx.BackColor = Color.White

        Me.lblSAPRx.Text = ""
        Me.lblSAPRx.ForeColor = Color.Black
        Me.lblSAPRx.BackColor = Color.White

        Me.txtSAPLastReply.Text = ""
        Me.txtSAPLastReply.ForeColor = Color.Black
        Me.txtSAPLastReply.BackColor = Color.White

        ' When AII is disabled, all three SAP displays show the same fixed string instead of
        ' staying blank.
        If (SettingsModule.Settings.DisableAII) Then
            Me.lblSAPTx.Text = EmbeddedStringReader.ReadString(29346)
            Me.lblSAPRx.Text = EmbeddedStringReader.ReadString(29346)
            Me.txtSAPLastReply.Text = EmbeddedStringReader.ReadString(29346)
        End If

    End Sub


#End Region
#End Region

End Class
