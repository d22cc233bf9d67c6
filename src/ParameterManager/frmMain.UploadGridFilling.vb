' Loads the stored parameter table and connection settings into the form's SQL, MQTT, custom (SMB)
' and URL tabs. Each Load…Details function copies one settings block from AppState into its
' controls and then calls the matching Fill…Grid. Each Fill…Grid rebuilds its grid with one row
' per PLCAddr entry: it fills each row's mode, status and address cells itself and leaves the
' shared parameter cells to FillParameterRow. For the MQTT and URL tabs, the loader sets the
' string-mode combo's Tag to -1 before filling the grid, so that the first AddrType 6 row can
' choose the string mode once.
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Rebuilds SqlGrid from AppState.PLCAddr. It returns the FillParameterRow result of the last
    ''' row loaded, or 0 if no row was loaded. Because of On Error Resume Next, a failing statement
    ''' on any row is skipped and the loop goes on, so one bad entry can leave single cells blank
    ''' without stopping the load.
    ''' </summary>
    Function FillSqlGrid() As Integer
        On Error Resume Next
        Dim I As Integer
        Dim rowResult As Int16 = 0
        ' SqlShowDB runs before the grid is cleared and before the ModbusType check, so it runs
        ' even when no rows are loaded.
        SqlShowDB()

        SqlGrid.Rows.Clear()
        ' For any ModbusType other than 1, the grid stays empty and 0 is returned.
        If AppState.ModbusType <> 1 Then Return 0

        For I = 0 To AppState.AnalogEntryCount - 1

            ' AnalogEntryCount may exceed MaxItem. The message reports the first item past the limit as
            ' I + 1, and no later items are loaded.
            If I >= AppState.MaxItem Then
                AddInfor(1, 0, UiStrings.Msg_StructOver & CStr(I + 1))
                Exit For
            End If

            If I >= SqlGrid.Rows.Count Then
                SqlGrid.Rows.Add()
            End If

            ' The background is reset to white because a row can keep its index across reloads.
            SqlGrid.Rows(I).DefaultCellStyle.BackColor = Color.White

            '*********************************************************************************************
            SqlGrid.Rows(I).Cells(0).Value = Format(I + 1, UiStrings.Msg_StringFmt)

            'Cell's Comobox
            Dim modeCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With modeCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Items.Clear()
                .Items.AddRange(AppState.RowTypes)
                ' Kind values do not follow the order of the RowTypes list, so each mode is
                ' mapped to its list position. Modes 0 and 4, and any unknown mode, all show the
                ' first entry.
                Select Case AppState.PLCAddr(I).Kind
                    Case 0
                        .Value = .Items(0)
                    Case 1
                        .Value = .Items(4)
                    Case 2
                        .Value = .Items(6)
                    Case 3
                        .Value = .Items(1)
                    Case 4
                        .Value = .Items(0)
                    Case 5
                        .Value = .Items(5)
                    Case 6
                        .Value = .Items(3)
                    Case 7
                        .Value = .Items(2)
                    Case 8
                        .Value = .Items(7)
                    Case 9
                        .Value = .Items(8)
                    Case 10
                        .Value = .Items(9)
                    Case Else
                        .Value = .Items(0)
                End Select
            End With
            ' A new combo cell is built for every row, so each row carries its own item list and
            ' selected value.
            SqlGrid.Rows(I).Cells(1) = modeCell

            ' rowResult is overwritten on every row, so only the last row's result reaches the
            ' caller.
            rowResult = FillParameterRow(SqlGrid, 1, I, 2)

            'criNum selectindex to ComboNum
            If AppState.PLCAddr(I).AddrType = 6 And SqlStrModeComboBox.Tag < 0 Then
                ' Only the low byte of StrMode picks the index, e.g. &H0203 gives 3.
                SqlStrModeComboBox.SelectedIndex = AppState.PLCAddr(I).StrMode Mod &H100
                SqlStrModeComboBox.Tag = SqlStrModeComboBox.SelectedIndex
            End If

            ' Columns 2 to 5 are not written here; they lie between cell 1 and cell 6, and
            ' FillParameterRow is passed 2 as its last argument.
            SqlGrid.Rows(I).Cells(6).Value = AppState.PLCAddr(I).Src_Addr
            ' Msg_BlankFlg markers in the stored name are shown as Msg_BlankReplace in the grid.
            SqlGrid.Rows(I).Cells(7).Value = Replace(AppState.PLCAddr(I).Name, UiStrings.Msg_BlankFlg, UiStrings.Msg_BlankReplace)

            Dim statusCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With statusCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Items.Clear()
                .Items.AddRange(AppState.statusstr)
                ' StatusTostr turns the numeric Enable value into one of the statusstr entries, so
                ' the cell's value matches an item in its list.
                .Value = AppState.StatusTostr(AppState.PLCAddr(I).Enable)
            End With
            SqlGrid.Rows(I).Cells(8) = statusCell

            ' Below 2048, both address columns show LocalAddr. From 2048 up, column 9 shows Addr
            ' less &H800, so Addr 2050 is shown as 2, while column 10 still shows LocalAddr.
            If AppState.PLCAddr(I).Addr < 2048 Then
                SqlGrid.Rows(I).Cells(9).Value = AppState.PLCAddr(I).LocalAddr
                SqlGrid.Rows(I).Cells(10).Value = AppState.PLCAddr(I).LocalAddr
            Else
                SqlGrid.Rows(I).Cells(9).Value = AppState.PLCAddr(I).Addr - &H800
                SqlGrid.Rows(I).Cells(10).Value = AppState.PLCAddr(I).LocalAddr
            End If
            SqlGrid.Rows(I).Cells(11).Value = AppState.PLCAddr(I).Enabled
            ' The string-mode combo's Tag, as it stands after the rows so far, is passed in. Rows
            ' before the first AddrType 6 row are therefore formatted with the Tag's earlier
            ' value.
            SqlGrid.Rows(I).Cells(12).Value = FormatRecordText(AppState.PLCAddr(I), SqlStrModeComboBox.Tag)

        Next

        ' RowCount is read after the loop. When MaxItem cuts the load short, the tooltip gives the
        ' number of rows loaded, not AnalogEntryCount.
        SqlGrid.Columns(0).ToolTipText = UiStrings.Msg_NumberOfItem & CStr(SqlGrid.RowCount)

        Return rowResult
    End Function

    ''' <summary>
    ''' Copies the MQTT settings into the MQTT tab's controls, then loads the MQTT grid. It always
    ''' returns 0.
    ''' </summary>
    Private Function LoadPrimaryDetails() As Integer
        ' When the upper-cased broker equals Msg_Auto, the localized auto text is shown instead of
        ' the stored value. Any other broker is shown with its blank markers replaced.
        Select Case UCase(AppState.MqttConfig.Broker)
            Case UiStrings.Msg_Auto
                MqttBrokerComboBox.Text = TextHelper.Localize(UiStrings.Msg_AutoKey, UiStrings.Msg_AutoText)
            Case Else
                MqttBrokerComboBox.Text = Replace(AppState.MqttConfig.Broker, UiStrings.Msg_BlankFlg, UiStrings.Msg_BlankReplace)
        End Select

        MqttPortBox.Text = AppState.MqttConfig.Port.ToString
        mqttClientIdBox.Text = Replace(AppState.MqttConfig.ClientId, UiStrings.Msg_BlankFlg, UiStrings.Msg_BlankReplace)
        MqttUserNameBox.Text = Replace(AppState.MqttConfig.UserName, UiStrings.Msg_BlankFlg, UiStrings.Msg_BlankReplace)
        MqttPasswordBox.Text = Replace(AppState.MqttConfig.Password, UiStrings.Msg_BlankFlg, UiStrings.Msg_BlankReplace)
        ' Index 0 is set first as the fallback, so a QoS outside 0 to 2 (for example 5) shows the
        ' first entry.
        MqttQosComboBox.SelectedIndex = 0
        Select Case AppState.MqttConfig.Qos
            Case 0 To 2
                MqttQosComboBox.SelectedIndex = AppState.MqttConfig.Qos
        End Select
        MqttRetainComboBox.SelectedIndex = 0
        ' Any nonzero Retain selects index 1, so both 1 and 2 show the second entry.
        If AppState.MqttConfig.Retain <> 0 Then MqttRetainComboBox.SelectedIndex = 1
        MqttKeepAliveBox.Text = CStr(AppState.MqttConfig.KeepAlive)
        ' Only a positive PingBroker ticks the box; 0 and negative values leave it clear.
        MqttPingBrokerCheckBox.Checked = AppState.MqttConfig.PingBroker > 0
        ' Any ClearSession value other than 0 or 1 falls back to index 0.
        MqttClearSessionComboBox.SelectedIndex = 0
        Select Case AppState.MqttConfig.ClearSession
            Case 0 To 1
                MqttClearSessionComboBox.SelectedIndex = AppState.MqttConfig.ClearSession
        End Select

        ' A Tag of -1 lets the first AddrType 6 row in FillMqttGrid choose the string mode.
        MqttStrModeComboBox.SelectedIndex = 0
        MqttStrModeComboBox.Tag = -1
        FillMqttGrid()

        Return 0
    End Function

    ''' <summary>
    ''' Rebuilds MqttGrid in the same way as FillSqlGrid, but with the MQTT item list and a
    ''' different column layout. The topic and name come before the parameter cells, and there is a
    ''' single address column.
    ''' </summary>
    Private Function FillMqttGrid() As Integer
        On Error Resume Next
        Dim I As Integer
        Dim rowResult As Int16 = 0
        MqttShowDB()

        MqttGrid.Rows.Clear()
        If AppState.ModbusType <> 1 Then Return 0

        For I = 0 To AppState.AnalogEntryCount - 1

            If I >= AppState.MaxItem Then
                AddInfor(1, 0, UiStrings.Msg_StructOver & CStr(I + 1))
                Exit For
            End If

            If I >= MqttGrid.Rows.Count Then
                MqttGrid.Rows.Add()
            End If

            MqttGrid.Rows(I).DefaultCellStyle.BackColor = Color.White

            '*********************************************************************************************
            MqttGrid.Rows(I).Cells(0).Value = Format(I + 1, UiStrings.Msg_StringFmt)

            'Cell's Comobox
            Dim modeCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With modeCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Items.Clear()
                .Items.AddRange(AppState.ItemTypeNames)
                ' Kinds 3, 5 and 7 have no case here, so they show item 0, the same as Kind 4 and
                ' any unknown Kind.
                Select Case AppState.PLCAddr(I).Kind
                    Case 0
                        .Value = .Items(2)
                    Case 1
                        .Value = .Items(7)
                    Case 2
                        .Value = .Items(5)
                    Case 4
                        .Value = .Items(0)
                    Case 6
                        .Value = .Items(4)
                    Case 8
                        .Value = .Items(8)
                    Case 9
                        .Value = .Items(9)
                    Case 10
                        .Value = .Items(10)
                    Case 11
                        .Value = .Items(3)
                    Case 12
                        .Value = .Items(1)
                    Case 13
                        .Value = .Items(6)
                    Case Else
                        .Value = .Items(0)
                End Select
            End With
            MqttGrid.Rows(I).Cells(1) = modeCell

            ' A missing Src_Addr is replaced with the default MQTT address inside AppState itself,
            ' not only in the grid. The change stays in PLCAddr after this call.
            If IsNothing(AppState.PLCAddr(I).Src_Addr) Then
                AppState.PLCAddr(I).Src_Addr = UiStrings.Msg_MQTT_AddressDefault
            End If

            ' Leading and trailing spaces are trimmed for display only; the stored Src_Addr keeps
            ' them.
            MqttGrid.Rows(I).Cells(2).Value = Trim(AppState.PLCAddr(I).Src_Addr.ToString)
            MqttGrid.Rows(I).Cells(3).Value = AppState.PLCAddr(I).Name

            ' Here FillParameterRow gets 4 as its last argument, because cells 2 and 3 already
            ' hold the address and name.
            rowResult = FillParameterRow(MqttGrid, 2, I, 4)

            'criNum selectindex to ComboNum
            If AppState.PLCAddr(I).AddrType = 6 And MqttStrModeComboBox.Tag < 0 Then
                MqttStrModeComboBox.SelectedIndex = AppState.PLCAddr(I).StrMode Mod &H100
                MqttStrModeComboBox.Tag = MqttStrModeComboBox.SelectedIndex
            End If

            Dim statusCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With statusCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Items.Clear()
                .Items.AddRange(AppState.statusstr)
                .Value = AppState.StatusTostr(AppState.PLCAddr(I).Enable)
            End With
            MqttGrid.Rows(I).Cells(8) = statusCell

            ' For Addr 2048 and above, column 9 shows the offset Addr (Addr 2100 gives 52). This
            ' grid has no second LocalAddr column, so Enabled and the record text move to columns
            ' 10 and 11.
            If AppState.PLCAddr(I).Addr < 2048 Then
                MqttGrid.Rows(I).Cells(9).Value = AppState.PLCAddr(I).LocalAddr
            Else
                MqttGrid.Rows(I).Cells(9).Value = AppState.PLCAddr(I).Addr - &H800
            End If
            MqttGrid.Rows(I).Cells(10).Value = AppState.PLCAddr(I).Enabled
            MqttGrid.Rows(I).Cells(11).Value = FormatRecordText(AppState.PLCAddr(I), MqttStrModeComboBox.Tag)

        Next

        MqttGrid.Columns(0).ToolTipText = UiStrings.Msg_NumberOfItem & CStr(MqttGrid.RowCount)

        Return rowResult
    End Function

    'SMB
    Private Function LoadGeneralDetails() As Integer
        ' Copies the SMB settings into the custom tab, maps ModeCode to a list position and then
        ' loads the custom grid. It always returns 0.
        smbListBox.Text = AppState.SmbConfig.ListText
        smbDefaultValueBox.Text = AppState.SmbConfig.DefaultValue.ToString
        smbUnitBox.Text = AppState.SmbConfig.UnitText
        SmbPeriodBox.Text = AppState.SmbConfig.Period.ToString
        ' Each extension box is ticked only when its flag is exactly 1; any other value, 2
        ' included, leaves it clear.
        SendExWordCheckBox.Checked = AppState.SmbConfig.SendExWord = 1
        SendExByteCheckBox.Checked = AppState.SmbConfig.SendExByte = 1
        ReadExWordCheckBox.Checked = AppState.SmbConfig.ReadExWord = 1
        ReadExByteCheckBox.Checked = AppState.SmbConfig.ReadExByte = 1

        Try
            ' ModeCodes 2, 5, 7, 8 and 9 map to positions 0 to 4. Any other code leaves the
            ' combo's current selection unchanged.
            Select Case AppState.SmbConfig.ModeCode
                Case 2
                    SmbModeComboBox.SelectedIndex = 0
                Case 5
                    SmbModeComboBox.SelectedIndex = 1
                Case 7
                    SmbModeComboBox.SelectedIndex = 2
                Case 8
                    SmbModeComboBox.SelectedIndex = 3
                Case 9
                    SmbModeComboBox.SelectedIndex = 4
            End Select
        Catch ex As Exception
            ' If setting the index fails, for example because the combo has fewer items than the
            ' index, the message goes to the console only and loading carries on to the grid.
            Console.WriteLine(UiStrings.Msg_SmbModeError & ex.Message)
        End Try
        FillSmbGrid()
        Return 0
    End Function

    'SMB
    Private Function FillSmbGrid() As Integer
        ' Rebuilds CustomGrid in the same way as the other grids. The data-type combo in column 6
        ' takes its selection from Src_Addr, and the record text uses a fixed label instead of a
        ' string-mode Tag.
        On Error Resume Next
        Dim I As Integer
        Dim rowResult As Int16 = 0
        SmbShowDB()

        CustomGrid.Rows.Clear()
        If AppState.ModbusType <> 1 Then Return 0

        For I = 0 To AppState.AnalogEntryCount - 1

            If I >= AppState.MaxItem Then
                AddInfor(1, 0, UiStrings.Msg_StructOver & CStr(I + 1))
                Exit For
            End If

            If I >= CustomGrid.Rows.Count Then
                CustomGrid.Rows.Add()
            End If

            CustomGrid.Rows(I).DefaultCellStyle.BackColor = Color.White

            '*********************************************************************************************
            CustomGrid.Rows(I).Cells(0).Value = Format(I + 1, UiStrings.Msg_StringFmt)

            'Cell's Comobox
            Dim modeCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With modeCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy

                .Items.Clear()
                .Items.AddRange(AppState.DetailTypeNames)
                ' Kinds 0, 1, 6, 8, 9 and 10 map in order to positions 0 to 5. Every other Kind
                ' shows position 0.
                Select Case AppState.PLCAddr(I).Kind
                    Case 0
                        .Value = .Items(0)
                    Case 1
                        .Value = .Items(1)
                    Case 6
                        .Value = .Items(2)
                    Case 8
                        .Value = .Items(3)
                    Case 9
                        .Value = .Items(4)
                    Case 10
                        .Value = .Items(5)
                    Case Else
                        .Value = .Items(0)
                End Select
            End With
            CustomGrid.Rows(I).Cells(1) = modeCell

            ' This grid passes 3 as FillParameterRow's second argument, where the SQL, MQTT and
            ' URL grids pass 1, 2 and 4.
            rowResult = FillParameterRow(CustomGrid, 3, I, 2)

            Dim dataTypeCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With dataTypeCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Items.Clear()
                ' Src_Addr holds the data-type index as text. Val reads its leading number, so
                ' non-numeric text gives index 0. An index outside OptionNames fails, and On Error
                ' Resume Next leaves this cell's value unset.
                .Items.AddRange(AppState.OptionNames)
                .Value = AppState.OptionNames(Val(AppState.PLCAddr(I).Src_Addr))
            End With
            CustomGrid.Rows(I).Cells(6) = dataTypeCell

            CustomGrid.Rows(I).Cells(7).Value = AppState.PLCAddr(I).Name

            Dim statusCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With statusCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Items.Clear()
                .Items.AddRange(AppState.statusstr)
                .Value = AppState.StatusTostr(AppState.PLCAddr(I).Enable)
            End With
            CustomGrid.Rows(I).Cells(8) = statusCell

            If AppState.PLCAddr(I).Addr < 2048 Then
                CustomGrid.Rows(I).Cells(9).Value = AppState.PLCAddr(I).LocalAddr
            Else
                CustomGrid.Rows(I).Cells(9).Value = AppState.PLCAddr(I).Addr - &H800
            End If
            CustomGrid.Rows(I).Cells(10).Value = AppState.PLCAddr(I).Enabled
            ' This grid has no string-mode combo, so Msg_SAE_DataAcq is passed where the other
            ' grids pass their combo's Tag.
            CustomGrid.Rows(I).Cells(11).Value = FormatRecordText(AppState.PLCAddr(I), UiStrings.Msg_SAE_DataAcq)

        Next

        CustomGrid.Columns(0).ToolTipText = UiStrings.Msg_NumberOfItem & CStr(CustomGrid.RowCount)

        Return rowResult
    End Function

    ''' <summary>
    ''' Adjusts the custom tab to the selected SMB mode. Position 4, which LoadGeneralDetails gives
    ''' to ModeCode 9, hides the data-type column, disables the four extension boxes and switches
    ''' column 7 to the alternative header and tooltip. Every other position restores them.
    ''' </summary>
    Private Sub UpdateColumnsForMode(sender As Object, e As EventArgs)
        Select Case SmbModeComboBox.SelectedIndex
            Case 4
                CustomGrid.Columns(6).Visible = False
                SendExByteCheckBox.Enabled = False
                SendExWordCheckBox.Enabled = False
                ReadExByteCheckBox.Enabled = False
                ReadExWordCheckBox.Enabled = False
                CustomGrid.Columns(7).HeaderText = TextHelper.Localize(UiStrings.Msg_SmbAltHeaderKey, UiStrings.Msg_SmbAltHeader)
                CustomGrid.Columns(7).ToolTipText = TextHelper.Localize(UiStrings.Msg_SmbAltTipKey, UiStrings.Msg_SmbAltTip)

            Case Else
                CustomGrid.Columns(6).Visible = True
                SendExByteCheckBox.Enabled = True
                SendExWordCheckBox.Enabled = True
                ReadExByteCheckBox.Enabled = True
                ReadExWordCheckBox.Enabled = True
                CustomGrid.Columns(7).HeaderText = TextHelper.Localize(UiStrings.Msg_SmbNameHeaderKey, UiStrings.Msg_SmbNameHeader)
                CustomGrid.Columns(7).ToolTipText = TextHelper.Localize(UiStrings.Msg_SmbNameTipKey, UiStrings.Msg_SmbNameTip)

        End Select
        ' Only positions below 3 (ModeCodes 2, 5 and 7) enable the send panel. With no selection
        ' the index is -1, which also enables it.
        BinSendPanel.Enabled = SmbModeComboBox.SelectedIndex < 3

    End Sub

    ''' <summary>
    ''' Copies the URL settings into the URL tab and then loads the URL grid. It always returns 0.
    ''' </summary>
    Private Function LoadUrlDetails() As Integer
        Select Case UCase(AppState.UrlConfig.Address)
            Case UiStrings.Msg_Auto
                UrlAddrNameComboBox.Text = TextHelper.Localize(UiStrings.Msg_AutoKey, UiStrings.Msg_AutoText)
            Case Else
                ' Unlike the MQTT broker, a non-auto address is shown exactly as stored, with no
                ' blank-marker replacement.
                UrlAddrNameComboBox.Text = AppState.UrlConfig.Address
        End Select
        RecvTimeBox.Text = AppState.UrlConfig.RecvTime.ToString
        ' Out-of-range DataMode, PostPut or Ssl values leave each combo's current selection
        ' unchanged; no fallback index is set first.
        If AppState.UrlConfig.DataMode >= 0 And AppState.UrlConfig.DataMode <= 2 Then
            UrlDataModeCombo.SelectedIndex = AppState.UrlConfig.DataMode
        End If

        If AppState.UrlConfig.PostPut >= 0 And AppState.UrlConfig.PostPut <= 1 Then
            UrlPostPutComboBox.SelectedIndex = AppState.UrlConfig.PostPut
        End If

        If AppState.UrlConfig.Ssl >= 0 And AppState.UrlConfig.Ssl <= 2 Then
            UrlSslComboBox.SelectedIndex = AppState.UrlConfig.Ssl
        End If
        UrlPeriodPortBox.Text = CStr(AppState.UrlConfig.Period)
        UrlSerialLineBox.Text = CStr(AppState.UrlConfig.SerialLine)
        ' Index 0 is the fallback string mode when no row has AddrType 6.
        UrlStrModeComboBox.SelectedIndex = 0
        ' A Tag of -1 lets the first AddrType 6 row in FillUrlGrid choose the string mode.
        UrlStrModeComboBox.Tag = -1
        FillUrlGrid()
        Return 0
    End Function

    ''' <summary>
    ''' Rebuilds UrlGrid in the same way as FillSqlGrid, but with the URL item list. The name sits
    ''' in column 2, ahead of the parameter cells.
    ''' </summary>
    Private Function FillUrlGrid() As Integer
        On Error Resume Next
        Dim I As Integer
        Dim rowResult As Int16 = 0
        UrlShowDB()

        UrlGrid.Rows.Clear()
        If AppState.ModbusType <> 1 Then Return 0

        For I = 0 To AppState.AnalogEntryCount - 1

            If I >= AppState.MaxItem Then
                AddInfor(1, 0, UiStrings.Msg_StructOver & CStr(I + 1))
                Exit For
            End If

            If I >= UrlGrid.Rows.Count Then
                UrlGrid.Rows.Add()
            End If

            UrlGrid.Rows(I).DefaultCellStyle.BackColor = Color.White

            '*********************************************************************************************
            UrlGrid.Rows(I).Cells(0).Value = Format(I + 1, UiStrings.Msg_StringFmt)

            'Cell's Comobox
            Dim modeCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With modeCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Items.Clear()
                .Items.AddRange(AppState.UrlTypeNames)
                ' Unlike the other grids, Kind 0 and unknown Kinds show item 4 rather than item 0.
                Select Case AppState.PLCAddr(I).Kind
                    Case 0
                        .Value = .Items(4)
                    Case 1
                        .Value = .Items(10)
                    Case 2
                        .Value = .Items(8)
                    Case 3
                        .Value = .Items(1)
                    Case 4
                        .Value = .Items(2)
                    Case 5
                        .Value = .Items(5)
                    Case 6
                        .Value = .Items(7)
                    Case 7
                        .Value = .Items(0)
                    Case 8
                        .Value = .Items(11)
                    Case 9
                        .Value = .Items(12)
                    Case 10
                        .Value = .Items(13)
                    Case 11
                        .Value = .Items(6)
                    Case 12
                        .Value = .Items(3)
                    Case 13
                        .Value = .Items(9)
                    Case Else
                        .Value = .Items(4)
                End Select
            End With
            UrlGrid.Rows(I).Cells(1) = modeCell
            UrlGrid.Rows(I).Cells(2).Value = AppState.PLCAddr(I).Name

            ' FillParameterRow gets 3 as its last argument because cell 2 already holds the name.
            rowResult = FillParameterRow(UrlGrid, 4, I, 3)

            'criNum selectindex to ComboNum
            If AppState.PLCAddr(I).AddrType = 6 And UrlStrModeComboBox.Tag < 0 Then
                UrlStrModeComboBox.SelectedIndex = AppState.PLCAddr(I).StrMode Mod &H100
                UrlStrModeComboBox.Tag = UrlStrModeComboBox.SelectedIndex
            End If

            Dim statusCell As DataGridViewComboBoxCell = New DataGridViewComboBoxCell()
            With statusCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy

                .Items.Clear()
                .Items.AddRange(AppState.statusstr)
                .Value = AppState.StatusTostr(AppState.PLCAddr(I).Enable)
            End With
            ' Because the name sits before the parameter cells, status and the later columns sit
            ' one position left of where SqlGrid has them.
            UrlGrid.Rows(I).Cells(7) = statusCell

            ' The same rule as SqlGrid applies: column 8 shows LocalAddr below 2048 and Addr less
            ' &H800 from 2048 up, while column 9 always shows LocalAddr.
            If AppState.PLCAddr(I).Addr < 2048 Then
                UrlGrid.Rows(I).Cells(8).Value = AppState.PLCAddr(I).LocalAddr
                UrlGrid.Rows(I).Cells(9).Value = AppState.PLCAddr(I).LocalAddr
            Else
                UrlGrid.Rows(I).Cells(8).Value = AppState.PLCAddr(I).Addr - &H800
                UrlGrid.Rows(I).Cells(9).Value = AppState.PLCAddr(I).LocalAddr
            End If
            UrlGrid.Rows(I).Cells(10).Value = AppState.PLCAddr(I).Enabled
            UrlGrid.Rows(I).Cells(11).Value = FormatRecordText(AppState.PLCAddr(I), UrlStrModeComboBox.Tag)

        Next

        ' As in the other grids, the tooltip counts the rows actually loaded.
        UrlGrid.Columns(0).ToolTipText = UiStrings.Msg_NumberOfItem & CStr(UrlGrid.RowCount)

        Return rowResult
    End Function
End Class
End Namespace
