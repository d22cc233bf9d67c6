Option Explicit On

Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form


    ''' <summary>
    ''' Returns 0 on success, otherwise a negative code naming the failed stage: -1 no units, -2 no
    ''' General parameters, -3 Master grid, -4 template grid, -5 discrete row, -6 settings save or
    ''' multi-unit row, -7 analog rows or limits, -8 setpoint pairs or overlapping addresses.
    ''' </summary>
    Private Function ValidateAndCollect(Optional ByVal e As Integer = 0) As Integer
        ' Validates the parameter inputs.
        ' Returns 0 on success.
        Dim n As Integer
        Dim otherRow, otherChannel As Integer
        Dim rowChannel As Integer
        Dim rowIndex As Integer
        Dim intInputCheck As Integer = 0
        Dim lastRowIndex As Integer


        ' Check: there needs to be at least one unit configured.
        If AppState.UnitCount < 1 Then MsgBox(UiStrings.NoUnitMessage, MsgBoxStyle.Exclamation, UiStrings.ParameterCheckTitle) : ShowHomePanel(Nothing, Nothing) : Return -1


        ' Have any General (packet) parameters been entered?
        If AppState.GeneralParameterCount < 1 Then MsgBox(UiStrings.NoGeneralParametersMessage, MsgBoxStyle.Exclamation, UiStrings.ParameterCheckTitle) : ShowHomePanel(Nothing, Nothing) : Return -2


        ' Validate the Master parameters.
        InfoGrid.Rows.Clear()
        ' The Master grid is cleared first; a True result from either grid check aborts
        ' validation.
        If ValidateParameterGrid() Then Return -3

        If ValidateTemplateGrid() Then Return -4


        ' Validate all the Unit parameters.
        If AppState.UnitCount = 1 Then

            ' Unit 1: validate the Discrete parameters.
            If dtgsvparam.Rows.Count >= 1 Then

                Dim paramRow As AppState.ParamRow

                lastRowIndex = dtgsvparam.Rows.Count - 1
                For rowIndex = 0 To lastRowIndex
                    ' Each valid row is stored at its grid index; the first failing row stops the
                    ' pass with -5.
                    If ValidateRowToRecord(rowIndex, paramRow) Then Return -5
                    AppState.IoInRows(rowIndex) = paramRow
                Next

            End If

            ' Unit 1: validate the Setpoint parameters.
            If AppState.AnalogParameterType > 0 And AppState.GeneralParameterCount = 0 Then
                ' Error - Unit 1 - Setpoints have been entered. But, no setpoints exist in the controller.
                AddInfor(2, 0, UiStrings.BoxHasNoDataPointsMessage)
                Return -7
            End If
            ' AnalogParameterType selects one of four grids (1 to 4); any other value skips analog
            ' validation.
            If AppState.AnalogParameterType = 1 Then
                ' The settings are saved before the rows are checked, so a later row failure still
                ' leaves them saved.
                If SaveSqlSettings() Then Return -6

                Dim sqlRecord As AppState.GridRecord
                AppState.AnalogEntryCount = 0


                ' Too many rows are rejected before any row is parsed, so PLCAddr is not
                ' written.
                If SqlGrid.Rows.Count > AppState.MaxItem Then
                    AddInfor(2, 0, UiStrings.TooManyDatabaseRowsPrefix & AppState.MaxItem)
                    Return -7
                End If
                ' Reset before the loop so a value left from an earlier call cannot satisfy the
                ' mandatory check below.
                _checkedRowCount = 0
                lastRowIndex = SqlGrid.Rows.Count - 1

                For rowIndex = 0 To lastRowIndex

                    ' Only this row type receives the caller's e; the other analog types pass 0.
                    If ParseRowValue(rowIndex, sqlRecord, Nothing, e) Then Return -7
                    AppState.AnalogEntryCount = AppState.AnalogEntryCount + 1
                    AppState.PLCAddr(rowIndex) = sqlRecord

                Next


                ' Have any mandatory Setpoints been omitted from the data entry fields?
                If AppState.SqlConfig.SetpointRequired <= 0 And _checkedRowCount <= 0 And AppState.AnalogEntryCount > 0 Then
                    AddInfor(2, 0, UiStrings.NoEnabledRowMessage)
                    Return -7
                End If

                ' _detailValues is read at indexes 0 to 3 here, so it must hold at least four
                ' elements when the analog type is 1. A positive first value of a pair needs a
                ' positive second value.
                If _detailValues(0) > 0 And _detailValues(1) <= 0 Then
                    AddInfor(2, 0, UiStrings.UnmatchedRowPrefix & _detailValues(0).ToString & UiStrings.MatchingRowTypeMiddle & AppState.RowTypes(0) & UiStrings.MatchingRowTypeSuffix)
                    Return -8
                End If
                If _detailValues(2) > 0 And _detailValues(3) <= 0 Then
                    AddInfor(2, 0, UiStrings.UnmatchedRowPrefix & _detailValues(2).ToString & UiStrings.MatchingRowTypeMiddle & AppState.RowTypes(4) & UiStrings.MatchingRowTypeSuffix)
                    Return -8
                End If

                ' Dual Setpoint Configuration
                If AppState.SqlConfig.GroupALevel >= 2 Then
                    ' Any value of 2 or more becomes 4; 0 and 1 are kept.
                    AppState.SqlConfig.GroupALevel = 4
                End If
                If AppState.SqlConfig.GroupBLevel >= 2 Then
                    AppState.SqlConfig.GroupBLevel = 4
                End If

                Console.WriteLine(UiStrings.DualSetpointLogPrefix & AppState.SqlConfig.GroupALevel & UiStrings.DualSetpointLogMiddle & AppState.SqlConfig.GroupBLevel)

            End If


            ' Unit 1: validate the Heat/Cool Grouping parameters.
            If AppState.AnalogParameterType = 2 Then
                If SaveMqttSettings() Then Return -6
                Dim mqttRecord As AppState.GridRecord
                AppState.AnalogEntryCount = 0


                If GetMqttGrid.Rows.Count > AppState.MaxItem Then
                    AddInfor(2, 0, UiStrings.TooManyMqttRowsPrefix & AppState.MaxItem)
                    Return -7
                End If
                _checkedRowCount = 0
                lastRowIndex = GetMqttGrid.Rows.Count - 1

                For rowIndex = 0 To lastRowIndex

                    If ValidateRowInput(rowIndex, mqttRecord, Nothing, 0) Then Return -7
                    AppState.AnalogEntryCount = AppState.AnalogEntryCount + 1
                    AppState.PLCAddr(rowIndex) = mqttRecord

                Next


                ' Have any mandatory Heat/Cool Grouping parameters been omitted from the data entry fields?
                If AppState.MqttConfig.GroupRequired <= 0 And _checkedRowCount <= 0 And AppState.AnalogEntryCount > 0 Then
                    AddInfor(2, 0, UiStrings.NoEnabledRowMessage)
                    Return -7
                End If
            End If


            ' Unit 1: validate the Hardware Analog Input parameters.
            If AppState.AnalogParameterType = 3 Then

                If ApplyConfiguration() Then Return -6
                Dim customRecord As AppState.GridRecord
                AppState.AnalogEntryCount = 0


                If CustomGrid.Rows.Count > AppState.MaxItem Then
                    AddInfor(2, 0, UiStrings.TooManySmbRowsPrefix & AppState.MaxItem)
                    Return -7
                End If
                _checkedRowCount = 0
                lastRowIndex = CustomGrid.Rows.Count - 1

                For rowIndex = 0 To lastRowIndex

                    If ValidateDetailRow(rowIndex, customRecord, Nothing, 0) Then Return -7
                    AppState.AnalogEntryCount = AppState.AnalogEntryCount + 1
                    AppState.PLCAddr(rowIndex) = customRecord

                Next

                ' Have any mandatory Hardware Analog Input parameters been omitted from the data entry fields?
                intInputCheck = 0
                ' The mandatory check applies only when InputKind is 1 or 3.
                If AppState.SmbConfig.InputKind = 1 Or AppState.SmbConfig.InputKind = 3 Then
                    intInputCheck = 1
                End If
                If AppState.SmbConfig.InputRequired <= 0 And _checkedRowCount <= 0 And AppState.AnalogEntryCount > 0 And intInputCheck > 0 Then
                    AddInfor(2, 0, UiStrings.NoEnabledRowMessage)
                    Return -7
                End If

            End If


            ' Unit 1: validate the Software Analog Input parameters.
            If AppState.AnalogParameterType = 4 Then

                If ValidateAndStoreSettings() Then Return -6
                Dim urlRecord As AppState.GridRecord
                AppState.AnalogEntryCount = 0


                If GetUrlGrid.Rows.Count > AppState.MaxItem Then
                    AddInfor(2, 0, UiStrings.TooManyUrlRowsPrefix & AppState.MaxItem)
                    Return -7
                End If
                _checkedRowCount = 0
                lastRowIndex = GetUrlGrid.Rows.Count - 1

                For rowIndex = 0 To lastRowIndex

                    If ReadGridRowIntoEntry(rowIndex, urlRecord, Nothing, 0) Then Return -7
                    AppState.AnalogEntryCount = AppState.AnalogEntryCount + 1
                    AppState.PLCAddr(rowIndex) = urlRecord

                Next

                ' Have any mandatory Software Analog Input parameters been omitted from the data entry fields?
                If AppState.UrlConfig.SoftInputRequired <= 0 And _checkedRowCount <= 0 And AppState.AnalogEntryCount > 0 Then
                    AddInfor(2, 0, UiStrings.NoEnabledRowMessage)
                    Return -7
                End If
                ' The address must lie in 0 to 255.
                If AppState.UrlConfig.SerialLine < 0 Or AppState.UrlConfig.SerialLine > 255 Then
                    AddInfor(2, 0, UiStrings.SerialAddressRangeMessage)
                    Return -7
                End If


            End If
        Else


            ' Multiple Unit Network.

            ' Validate the Unit Type.
            ' Validate the Unit parameters.

            Dim rowData As AppState.RowData

            'Initialise the number of discretes and analogs in the controller
            AppState.AnalogCount = 0
            AppState.AnalogPointTotal = 0

            For rowIndex = 0 To dtgSetAdd.Rows.Count - 1

                ' Validate the Address range of the Unit Type.
                If rowIndex >= AppState.MaxUnitRows Then AddInfor(2, 0, UiStrings.TooManyChannelRowsMessage) : Exit For


                If ValidateRow(rowIndex, rowData) Then Return -6

                ' Only rows at even indexes (0, 2, 4, ...) are counted as analog. Column 8 goes
                ' through Val and Fix, so non-numeric text adds 0 and 7.9 adds 7.
                If rowIndex Mod 2 = 0 Then
                    AppState.AnalogCount = AppState.AnalogCount + 1           'Odd index represent Analog parameters
                    AppState.AnalogPointTotal = AppState.AnalogPointTotal + Fix(Val(dtgSetAdd.Rows(rowIndex).Cells(8).Value))           'The Max
                End If

            Next

            ' Rounds the analog point total up to a multiple of 4, e.g. 9 becomes 12; 12 stays 12.
            If AppState.AnalogPointTotal Mod 4 > 0 Then
                AppState.AnalogPointTotal = AppState.AnalogPointTotal + (4 - AppState.AnalogPointTotal Mod 4)
            End If

            ' Check: Overlapping addresses.
            If AppState.AnalogCount > 0 Then   'Only validate when there is at least one analog parameter defined
                ' A result of 0 also returns -8 but adds no message. The message shows the row and
                ' start address plus one, so they appear 1-based.
                Dim conflict As Integer = FindConflict(n, otherRow, rowChannel, otherChannel)
                If conflict <= 0 Then
                    If conflict = -1 Then
                        AddInfor(2, 0, UiStrings.ChannelNameConflictPrefix & (n + 1) & UiStrings.ConflictChannelMiddle & rowChannel & UiStrings.ConflictAndRowMiddle & (otherRow + 1) & UiStrings.ConflictChannelMiddle & otherChannel & UiStrings.ConflictMessageEnd)
                    End If
                    If conflict = -2 Then
                        AddInfor(2, 0, UiStrings.ChannelTypeConflictPrefix & (n + 1) & UiStrings.ConflictChannelMiddle & rowChannel & UiStrings.ConflictAndRowMiddle & (otherRow + 1) & UiStrings.ConflictChannelMiddle & otherChannel & UiStrings.ConflictMessageEnd)
                    End If
                    Return -8
                End If
            End If
        End If

        ' If the PC Controller Address is less than zero, set it to zero.
        AppState.PcAddress = My.Forms.CommSettings.cmb_PCAddress.SelectedIndex

        ' SelectedIndex is -1 when nothing is chosen, so the address falls back to the first
        ' entry.
        If AppState.PcAddress < 0 Then AppState.PcAddress = 0


        ' Add the Checksum boolean to the CommPortOptions variable.
        If My.Forms.CommSettings.cmbChecksum1.Checked Then
            AppState.CommPortOptions = AppState.CommPortOptions Or 1
        Else
            ' The Checksum boolean is set to False. So make sure its flag is removed from CommPortOptions.
            If (AppState.CommPortOptions And 1) > 0 Then AppState.CommPortOptions = (AppState.CommPortOptions Xor 1)
        End If


        ' Add the DST boolean to the DaylightSaving variable.
        AppState.DaylightSaving = 0
        If My.Forms.CommSettings.cmbAutoDST1.Checked Then AppState.DaylightSaving = 1
        ' Val returns 0 for text that does not start with a number.
        AppState.RetryTime = Val(My.Forms.CommSettings.txtRetryTime1.Text)


        ' Save the combo-box's selected indexes.
        AppState.UnitType = My.Forms.CommSettings.cmbUnitType.SelectedIndex
        AppState.MasterAddress = My.Forms.CommSettings.cmbMasterAddress.SelectedIndex
        AppState.BaudRate = My.Forms.CommSettings.cmbBaudrate1.SelectedIndex


        ' This value is sent to the controller via the PC Direct Interface; change a null value to the first choice.
        If My.Forms.CommSettings.cmbDemandTime1.SelectedIndex < 0 Then My.Forms.CommSettings.cmbDemandTime1.SelectedIndex = 0


        ' Demand times over 240 are not supported.
        If Val(My.Forms.CommSettings.txtDemandTime1.Text) > 240 Then My.Forms.CommSettings.txtDemandTime1.Text = UiStrings.MaxDemandMinutesText
        ' Packs the combo index above the text value, e.g. index 2 and text 30 give 2 * 256 + 30 =
        ' 542.
        AppState.DemandTime = My.Forms.CommSettings.cmbDemandTime1.SelectedIndex * 256 + Val(My.Forms.CommSettings.txtDemandTime1.Text)


        ' Save the combo-box's selected indexes.
        If My.Forms.CommSettings.cmbPulseWidth1.SelectedIndex < 0 Then My.Forms.CommSettings.cmbPulseWidth1.SelectedIndex = 0
        AppState.PulseWidth = My.Forms.CommSettings.cmbPulseWidth1.SelectedIndex

        ' This value is sent to the controller via the PC Direct Interface; change a null value to the first choice.
        If My.Forms.CommSettings.cmbRingSelectCoil1.SelectedIndex < 0 Then My.Forms.CommSettings.cmbRingSelectCoil1.SelectedIndex = 0
        AppState.RingSelectCoil = My.Forms.CommSettings.cmbRingSelectCoil1.SelectedIndex

        ' This value is sent to the controller via the PC Direct Interface; change a null value to the second choice.
        If My.Forms.CommSettings.cmbCriticalAlarm1.SelectedIndex < 0 Then My.Forms.CommSettings.cmbCriticalAlarm1.SelectedIndex = 1
        ' With nothing selected the second entry (index 1) is used.
        AppState.CriticalAlarm = My.Forms.CommSettings.cmbCriticalAlarm1.SelectedIndex

        ' This value is sent to the controller via the PC Direct Interface; change a null value to zero.
        AppState.DelayPort = Val(My.Forms.CommSettings.txtDelayPort0.Text)
        If AppState.DelayPort < 0 Then AppState.DelayPort = 0
        ' The delay is clamped to 0 to 28800.
        If AppState.DelayPort > 28800 Then AppState.DelayPort = 28800

        Return 0
    End Function


    Private Sub OnOpenClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ShowSettingsWindow(Nothing, Nothing)

    End Sub
    Private Sub ShowSettingsWindow(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' A visible window is only brought to the front, so Show is not called twice.
        If Not My.Forms.SettingsWindow.Visible Then
            My.Forms.SettingsWindow.Show()
        Else
            My.Forms.SettingsWindow.Activate()
        End If

    End Sub

End Class
End Namespace
