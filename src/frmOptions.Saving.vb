' Validates, saves and tests the options form's settings. ValidateLineNumber checks the line
' number, the SAP AII port and whether the connection string has changed since its last successful
' test. SaveToRegistrySettings then copies the controls into SettingsModule.Settings and writes
' them out through Constants.UpdateConfigFile. TestDatabaseConnection records the string it proved
' in _dbConnectionText, which is the value the validation compares against, so testing before
' saving avoids the confirmation prompt. UpdatePrinter2Tab probes the selected bottom serial port
' and shows the outcome in the printer result labels.
Option Strict On

Imports System.Data.SqlClient
Imports Holders

Partial Public Class frmOptions
    Inherits Form

    ''' <summary>
    ''' Runs three checks in order and stops at the first failure, focusing the failing control and,
    ''' for the port and the connection string, switching to its tab. It returns True only when all
    ''' three pass. Example: "10000" in the line number fails because 10000 exceeds 9999.
    ''' </summary>
    Private Function ValidateLineNumber() As Boolean
        If Not IsValidNumber(Trim(txtLineNum.Text), 0, 9999) Then
            MsgBox("The Line Number is not valid number between 0 and 9999. " & _
                    "Please reenter the number and try saving the settings again.")
            txtLineNum.Focus()
            Return False
        End If

        If Not IsValidNumber(Trim(txtSAPAIIPort.Text), 0, 99999) Then
            MsgBox("The SAP AII Port is not valid port number between 0 and 99999. " & _
                    "Please reenter the port number and try saving the settings again.")
            tcMain.SelectedTab = tpSAPAll
            txtSAPAIIPort.Focus()
            Return False
        End If

        ' _dbConnectionText holds the last trimmed string that TestDatabaseConnection opened
        ' successfully. Answering anything but Yes leaves the user on the database tab and blocks
        ' the save.
        If Trim(txtConnectionString.Text) <> _dbConnectionText Then
            If MsgBox("The database connection string has changed and has not been tested. " & _
                      "Do you want to save it anyway?", MsgBoxStyle.YesNo, "Database Connection") <> MsgBoxResult.Yes Then
                tcMain.SelectedTab = tpDatabase
                txtConnectionString.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Expects ValidateLineNumber to have passed first, since CInt throws on non-numeric line
    ''' number or port text. Every value is set on the shared settings object before the single
    ''' write at the end.
    ''' </summary>
    Private Sub SaveToRegistrySettings()
        SettingsModule.Settings.LineNum = CInt(Trim(txtLineNum.Text))
        ' Secondary is tested before primary. If neither radio button is checked, the value 3 is
        ' stored. The values are those the main window reads: 0 standard only, 1 ConnectShip only.
        If radStandardShippingOnly.Checked Then
            SettingsModule.Settings.ShippingOptions = 0
        ElseIf radConnectShipOnly.Checked Then
            SettingsModule.Settings.ShippingOptions = 1
        Else
            SettingsModule.Settings.ShippingOptions = 3
        End If
        SettingsModule.Settings.SAPAIIServer = txtSAPAIIServer.Text
        SettingsModule.Settings.SAPAIIPort = CInt(txtSAPAIIPort.Text)
        SettingsModule.Settings.ProgisticsServer = txtProgisticsServer.Text

        SettingsModule.Settings.DBConnectionString = _
            Trim(txtConnectionString.Text)

        ' With no selection the port name is cleared to Nothing rather than kept.
        If cboTopAppSerialPorts.SelectedItem IsNot Nothing Then
            SettingsModule.Settings.TopAppSerialPortName = CStr(cboTopAppSerialPorts.SelectedItem)
        Else
            SettingsModule.Settings.TopAppSerialPortName = Nothing
        End If
        If cboBottomAppSerialPort.SelectedItem IsNot Nothing Then
            SettingsModule.Settings.BottomAppSerialPortName = CStr(cboBottomAppSerialPort.SelectedItem)
        Else
            SettingsModule.Settings.BottomAppSerialPortName = Nothing
        End If
        SettingsModule.Settings.UseDualHeadedPrinter = ChkUseDualHeadPrinter.Checked
        SettingsModule.Settings.UseDirectShipOnly = ChkBoxUseDirectShipOnly.Checked
        ' Unlike the serial ports, having no selection here leaves the stored direct-ship port
        ' unchanged.
        If cboDirectShipPort.SelectedItem IsNot Nothing Then
            SettingsModule.Settings.DirectShipPrinterPort = CStr(cboDirectShipPort.SelectedItem)
        End If

        SettingsModule.Settings.RFIDIP = txtRFIDIPAdrs.Text
        ' CByte throws an OverflowException if a trackbar value lies outside 0 to 255.
        SettingsModule.Settings.RFIDReadPower = CByte(trkRFIDPower.Value)
        SettingsModule.Settings.RFIDEnvironment = CByte(trkRFIDEnvironment.Value)
        SettingsModule.Settings.Antenna1Combined = chkAnt1c.Checked
        SettingsModule.Settings.Antenna2Combined = chkAnt2c.Checked
        SettingsModule.Settings.Antenna3Combined = chkAnt3c.Checked
        SettingsModule.Settings.Antenna4Combined = chkAnt4c.Checked
        SettingsModule.Settings.Antenna1Active = chkAnt1a.Checked
        SettingsModule.Settings.Antenna2Active = chkAnt2a.Checked
        SettingsModule.Settings.Antenna3Active = chkAnt3a.Checked
        SettingsModule.Settings.Antenna4Active = chkAnt4a.Checked

        SettingsModule.Settings.PLCIP = txtDIOIPAdrs.Text

        ' Values assigned above are not persisted until this call writes the whole settings
        ' object.
        Constants.UpdateConfigFile(SettingsModule.Settings)
    End Sub

    ''' <summary>
    ''' Checks all direct children first, so a direct child wins over any deeper match. Below that
    ''' level, the first child's subtree is searched fully before the next child's. Returns Nothing
    ''' when no control has the name.
    ''' </summary>
    Private Function GetControlByName(ByVal pControl As Control, ByVal pControlName As String) As Control
        For Each c As Control In pControl.Controls
            If c.Name = pControlName Then
                Return c
            End If
        Next

        For Each child As Control In pControl.Controls
            Dim target As Control = GetControlByName(child, pControlName)
            If target IsNot Nothing Then
                Return target
            End If
        Next

        Return Nothing
    End Function

    Private Function IsValidNumber(ByVal pValue As String, ByVal pMin As Integer, ByVal pMax As Integer) As Boolean
        ' Empty text fails at once.
        If String.Compare("", pValue) = 0 Then
            Return False
        End If

        Dim value As Integer
        Try
            ' CInt rounds decimals rather than rejecting them, so "12.6" passes as 13. Text it
            ' cannot convert, or text that overflows Integer, is caught and fails.
            value = CInt(pValue)
        Catch ex As Exception
            Return False
        End Try

        ' Both bounds are inclusive: with 0 and 9999, the values 0 and 9999 pass and -1 fails.
        If value < pMin Or pMax < value Then
            Return False
        End If

        Return True
    End Function

    Private Sub TestDatabaseConnection()
        Dim connStr As String = Trim(txtConnectionString.Text())

        Try
            ' The connection counts as working only if both opening it and opening the
            ' authentication table succeed. Any exception skips recording success below.
            Using conn As New SqlConnection
                SqlDBInterface.OpenConnection(conn, connStr)
                SqlDBInterface.OpenAuthenticationTable(conn)
                SqlDBInterface.CloseAndDisposeConnection(conn)
            End Using

            ' Stored only on success, so ValidateLineNumber no longer asks about this exact
            ' string.
            _dbConnectionText = connStr
            MsgBox("The database connection succeeded.", MsgBoxStyle.Information, "Database Connection")
        Catch sqlEx As SqlException
            MsgBox(sqlEx.Message, MsgBoxStyle.Critical, "Error.")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error.")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the result labels first, so with no bottom port selected they end up shown empty.
    ''' </summary>
    Private Sub UpdatePrinter2Tab()
        lblTopAppSerialTestResult.Text = ""
        Aesthetics.SetTooltip(lblTopAppSerialTestResult, CstrCLICK_TO_UPDATE)

        lblTopAppSerialTestResultData.Text = ""

        ' Look up the server name and TCP port for the selected bottom port
        If cboBottomAppSerialPort.SelectedItem IsNot Nothing Then
            Try
                Dim port As String = Trim(CStr(cboBottomAppSerialPort.SelectedItem))
                Dim serverName As String = Nothing
                Dim portStr As String = Nothing

                ' When TestCommPort finds a printer, it fills serverName and portStr through its
                ' ByRef arguments, and they are shown as server:port.
                Dim bFoundIt As Boolean = _bottomPrinterControl.TestCommPort(port, PrinterTestBaudRate, serverName, portStr)

                If bFoundIt = True Then
                    lblTopAppSerialTestResult.Text = "Printer found"
                    Aesthetics.SetTooltip(lblTopAppSerialTestResult, CstrCLICK_TO_UPDATE)

                    lblTopAppSerialTestResultData.Text = serverName & ":" & portStr
                Else
                    lblTopAppSerialTestResult.Text = CstrServerBLANK
                    Aesthetics.SetTooltip(lblTopAppSerialTestResult, CstrCLICK_TO_EDIT)
                    lblTopAppSerialTestResultData.Text = ""
                End If
            Catch ex As Exception
                ' Exceptions are shown in the labels instead of being raised to the caller.
                lblTopAppSerialTestResult.Text = "Error."
                Aesthetics.SetTooltip(lblTopAppSerialTestResult, CstrCLICK_TO_EDIT)
                lblTopAppSerialTestResultData.Text = ex.Message
            End Try
        End If

        lblTopAppSerialTestResult.Visible = True
        lblTopAppSerialTestResultData.Visible = True
    End Sub

End Class
