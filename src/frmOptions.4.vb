Option Strict On

Imports System.Data.SqlClient
Imports Holders

Partial Public Class frmOptions
    Inherits Form

    Private Function ValidateLineNumber() As Boolean
        If Not IsValidNumber(Trim(HostTextBox.Text), 0, 9999) Then
            MsgBox("The Line Number is not valid number between 0 and 9999. " & _
                    "Please reenter the number and try saving the settings again.")
            HostTextBox.Focus()
            Return False
        End If

        If Not IsValidNumber(Trim(SapAiiPortTextBox.Text), 0, 99999) Then
            MsgBox("The SAP AII Port is not valid port number between 0 and 99999. " & _
                    "Please reenter the port number and try saving the settings again.")
            OptionsTabs.SelectedTab = DatabaseTab
            SapAiiPortTextBox.Focus()
            Return False
        End If

        ' _dbConnectionText is set only after a successful connection test, so any edit since the
        ' last good test brings up this prompt. Answering No keeps the dialog open on the field.
        If Trim(DbConnectionStringTextBox.Text) <> _dbConnectionText Then
            If MsgBox("The database connection string has changed and has not been tested. " & _
                      "Do you want to save it anyway?", MsgBoxStyle.YesNo, "Database Connection") <> MsgBoxResult.Yes Then
                OptionsTabs.SelectedTab = SecurityTab
                DbConnectionStringTextBox.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub SaveToRegistrySettings()
        ' CInt throws on text that is not a number, so ValidateLineNumber must have returned True
        ' before this runs.
        SettingsModule.Settings.LineNum = CInt(Trim(HostTextBox.Text))
        ' Secondary is tested before primary. If neither radio button is checked, the value 3 is
        ' stored.
        If SecondaryModeRadio.Checked Then
            SettingsModule.Settings.ShippingOptions = 1
        ElseIf PrimaryModeRadio.Checked Then
            SettingsModule.Settings.ShippingOptions = 2
        Else
            SettingsModule.Settings.ShippingOptions = 3
        End If
        SettingsModule.Settings.SAPAIIServer = SapAiiServerTextBox.Text
        ' This relies on the port already passing the 0 to 99999 check in ValidateLineNumber.
        SettingsModule.Settings.SAPAIIPort = CInt(SapAiiPortTextBox.Text)
        SettingsModule.Settings.ProgisticsServer = ProgisticsServerTextBox.Text

        SettingsModule.Settings.DBConnectionString = _
            Trim(DbConnectionStringTextBox.Text)

        If TopAppSerialPortComboBox.SelectedItem IsNot Nothing Then
            SettingsModule.Settings.TopAppSerialPortName = CStr(TopAppSerialPortComboBox.SelectedItem)
        Else
            SettingsModule.Settings.TopAppSerialPortName = Nothing
        End If
        If BottomAppSerialPortComboBox.SelectedItem IsNot Nothing Then
            SettingsModule.Settings.BottomAppSerialPortName = CStr(BottomAppSerialPortComboBox.SelectedItem)
        Else
            SettingsModule.Settings.BottomAppSerialPortName = Nothing
        End If
        SettingsModule.Settings.UseDualHeadedPrinter = UseDualHeadedPrinterCheckBox.Checked
        SettingsModule.Settings.UseDirectShipOnly = UseDirectShipOnlyCheckBox.Checked
        ' With no selection the stored direct-ship port is left as it was. The top and bottom port
        ' names above are cleared to Nothing in that case.
        If DirectShipPrinterPortComboBox.SelectedItem IsNot Nothing Then
            SettingsModule.Settings.DirectShipPrinterPort = CStr(DirectShipPrinterPortComboBox.SelectedItem)
        End If

        SettingsModule.Settings.RFIDIP = RfidIpTextBox.Text
        ' CByte throws OverflowException for values outside 0 to 255, so both track bars must keep
        ' their range inside that.
        SettingsModule.Settings.RFIDReadPower = CByte(RfidReadPowerTrackBar.Value)
        SettingsModule.Settings.RFIDEnvironment = CByte(RfidEnvironmentTrackBar.Value)
        SettingsModule.Settings.Antenna1Combined = Antenna1CombinedCheckBox.Checked
        SettingsModule.Settings.Antenna2Combined = Antenna2CombinedCheckBox.Checked
        SettingsModule.Settings.Antenna3Combined = Antenna3CombinedCheckBox.Checked
        SettingsModule.Settings.Antenna4Combined = Antenna4CombinedCheckBox.Checked

        SettingsModule.Settings.PLCIP = PlcIpTextBox.Text

        ' The config file is written once, after every field has been copied into Settings.
        Constants.UpdateConfigFile(SettingsModule.Settings)
    End Sub

    ''' <summary>
    ''' Direct children are checked before any grandchildren, then each child's subtree is searched
    ''' in turn. The first match wins, pControl itself is never compared, and Nothing means no
    ''' match.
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

    ''' <summary>
    ''' Bounds are inclusive. CInt also accepts decimal text and rounds it to the nearest even
    ''' integer, so "2.5" gives 2 and passes.
    ''' </summary>
    Private Function IsValidNumber(ByVal pValue As String, ByVal pMin As Integer, ByVal pMax As Integer) As Boolean
        ' Empty text is rejected here, before CInt would throw on it.
        If String.Compare("", pValue) = 0 Then
            Return False
        End If

        Dim value As Integer
        Try
            value = CInt(pValue)
        Catch ex As Exception
            Return False
        End Try

        If value < pMin Or pMax < value Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The string is recorded as tested only if both the open and the authentication table step
    ''' succeed. On failure the earlier tested value stays.
    ''' </summary>
    Private Sub IBMLogin()
        Dim connStr As String = Trim(DbConnectionStringTextBox.Text())

        Try
            Using conn As New SqlConnection
                SqlDBInterface.OpenInBoundDB(conn, connStr)
                SqlDBInterface.OpenAuthenticationTable(conn)
                SqlDBInterface.CloseAndDisposeConnection(conn)
            End Using

            _dbConnectionText = connStr
            MsgBox("The database connection succeeded.", MsgBoxStyle.Information, "Database Connection")
        Catch sqlEx As SqlException
            MsgBox(sqlEx.Message, MsgBoxStyle.Critical, "Error.")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error.")
        End Try
    End Sub

    ''' <summary>
    ''' The labels are cleared first so an old lookup result never remains. With no bottom port
    ''' selected, they are shown blank.
    ''' </summary>
    Private Sub UpdatePrinter2Tab()
        StatusLabel2.Text = ""
        Aesthetics.SetTooltip(StatusLabel2, CstrCLICK_TO_UPDATE)

        DetailLabel.Text = ""

        ' Look up the server name and TCP port for the selected bottom port
        If BottomAppSerialPortComboBox.SelectedItem IsNot Nothing Then
            Try
                Dim port As String = Trim(CStr(BottomAppSerialPortComboBox.SelectedItem))
                Dim serverName As String = Nothing
                Dim portStr As String = Nothing

                ' Only what the call leaves in serverName and portStr is displayed, and both start
                ' as Nothing.
                Dim bFoundIt As Boolean = _bottomPrinterControl.TestCommPort(port, pcTARGET, serverName, portStr)

                If bFoundIt = True Then
                    StatusLabel2.Text = "Printer found"
                    Aesthetics.SetTooltip(StatusLabel2, CstrCLICK_TO_UPDATE)

                    ' The result is shown as server:port, for example "PRN01:9100".
                    DetailLabel.Text = serverName & ":" & portStr
                Else
                    StatusLabel2.Text = CstrServerBLANK
                    Aesthetics.SetTooltip(StatusLabel2, CstrCLICK_TO_EDIT)
                    DetailLabel.Text = ""
                End If
            Catch ex As Exception
                StatusLabel2.Text = "Error."
                Aesthetics.SetTooltip(StatusLabel2, CstrCLICK_TO_EDIT)
                ' The exception text is shown in the detail label, not in a message box.
                DetailLabel.Text = ex.Message
            End Try
        End If

        StatusLabel2.Visible = True
        DetailLabel.Visible = True
    End Sub

End Class
