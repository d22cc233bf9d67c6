Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Shared pool of combo cells for both grids. Its length must cover every entry with options in
    ''' the parameter groups and the templates together, since one running index walks both.
    ''' </summary>
    Dim _comboCells() As DataGridViewComboBoxCell

#Region " FILL THE PARAMETER LIST CONTROLS "
    ''' <summary>
    ''' Rebuilds the parameter grid and then the template grid from the loaded definitions. Always
    ''' returns 0.
    ''' </summary>
    Private Function LoadParameterGrids() As Integer 'INTRODUZIDA VERSÃO 2.0.5

        Dim kk As Integer, ci As Integer
        Dim kcol As Integer = 0

        Dim ccol As Integer = 0
        Dim ColCont As Integer = 0

        Dim btxt() As String
        Dim idx As Integer
        Dim dlt As Integer

        ' Requires _comboCells to be allocated already. Clearing alone is not enough, because the
        ' loop below must replace every slot.
        Array.Clear(_comboCells, 0, _comboCells.Count)     ' CLEAR THE ARRAY OF DATAGRIDCOMBO DA MODEL

        ' Fresh cells are needed each load; reusing a cell would append a second copy of its
        ' options through AddRange.
        kcol = UBound(_comboCells)      ' CREATE A COMBO ARRAY
        While (kk <= kcol)
            _comboCells(kk) = New DataGridViewComboBoxCell
            kk = kk + 1
        End While

        dtgparmodel.Rows.Clear()
        For kk = 0 To (Catalog.Groups.Count - 1)
            ' With model version 2 only groups 0 to 2 are loaded.
            If AppState.ProtocolVersion = 2 And kk > 2 Then Exit For
            ' The state resets to on for each group. Entries after the state entry inherit its
            ' value; entries before it use 1.
            dlt = 1

            For ci = 0 To UBound(Catalog.Groups(kk).Entries)

                dtgparmodel.Rows.Add(1)     ' Add the row and sets the height
                dtgparmodel.Rows(ColCont).Height = 26

                ' INSERT THE PARAMETER NAME
                dtgparmodel.Rows(ColCont).Cells(1).Value = Catalog.Groups(kk).Name & UiStrings.NameSeparator() & Catalog.Groups(kk).Entries(ci).Name

                ' INSERT THE PARAMETER STATE
                If LCase(Catalog.Groups(kk).Entries(ci).Kind).Trim = UiStrings.StateKind() Then
                    dlt = Val(Catalog.Groups(kk).Entries(ci).Value)
                    ' Group 0 never shows the off icon, whatever its state.
                    If (dlt = 0 Or dlt = 3) And kk > 0 Then
                        dtgparmodel.Rows(ColCont).Cells(0).Value = picStateOff.Image
                    Else : dtgparmodel.Rows(ColCont).Cells(0).Value = picStateOn.Image
                    End If
                Else : dtgparmodel.Rows(ColCont).Cells(0).Value = picStateNone.Image
                End If

                'IF NOT PRINT THE HIDDEN VALUES
                If (dlt = 0 Or dlt = 3) And kk > 0 Then
                    ' With state 0 or 3, entry 0 stays visible, and with state 3 entry 2 also
                    ' stays visible. Every other entry of the group is hidden.
                    If (ci > 0) And (dlt <> 3 Or ci <> 2) Then
                        dtgparmodel.Rows(ColCont).Visible = False
                    End If
                    If (dlt = 3) And (ci = 2) Then
                        dtgparmodel.Rows(ColCont).Cells(1).Value = Catalog.Groups(kk).Name & UiStrings.NameSeparator() & Catalog.Groups(kk).Entries(ci).Name & UiStrings.HiddenSuffix()
                    End If
                Else
                    ' Rules apply in order: version 2 shows entry 8, then hides entries 13 and 14,
                    ' then state 2 overrides, then the entry's own flag.
                    If (AppState.ProtocolVersion = 2) And ci = 8 Then
                        dtgparmodel.Rows(ColCont).Visible = True
                    Else
                        If (AppState.ProtocolVersion = 2) And ci >= 13 And ci <= 14 Then
                            dtgparmodel.Rows(ColCont).Visible = False
                        Else
                            ' State 2 forces entries 1, 15 and 16 visible. Entry 4 is shown only
                            ' while entry 1 holds 0.
                            If dlt = 2 And (ci = 15 Or ci = 16 Or ci = 1 Or ci = 4) Then    ' version 2.0.B, 2.0.C
                                dtgparmodel.Rows(ColCont).Visible = True
                                If ci = 4 Then
                                    dtgparmodel.Rows(ColCont).Visible = (Catalog.Groups(kk).Entries(1).Value = 0)
                                End If
                            Else
                                dtgparmodel.Rows(ColCont).Visible = Catalog.Groups(kk).Entries(ci).Visible
                            End If
                        End If
                    End If
                End If

                If IsNothing(Catalog.Groups(kk).Entries(ci).Options) Then       ' IF IS A FIXED VALUE
                    dtgparmodel.Rows(ColCont).Cells(2).Style.ForeColor = Color.Navy

                    ' Hex display applies only to device type 4 with at least six fields. Fields 2
                    ' to 5 become hex unless field 2 or field 4 is 16, e.g. 255 shows as FF.
                    If Catalog.Groups(kk).Entries(ci).Kind = UiStrings.HexKind() And AppState.DeviceType = 4 Then
                        btxt = Split(Catalog.Groups(kk).Entries(ci).Value.ToString, UiStrings.ValueSeparator()) ' version 2.0.C
                        If UBound(btxt) >= 5 Then
                            If Val(btxt(2)) <> 16 And Val(btxt(4)) <> 16 Then
                                dtgparmodel.Rows(ColCont).Cells(2).Value = btxt(0) & UiStrings.ValueSeparator() & btxt(1) & UiStrings.ValueSeparator() & Hex(btxt(2)) & UiStrings.ValueSeparator() & Hex(btxt(3)) & UiStrings.ValueSeparator() & Hex(btxt(4)) & UiStrings.ValueSeparator() & Hex(btxt(5))
                            Else : dtgparmodel.Rows(ColCont).Cells(2).Value = btxt(0) & UiStrings.ValueSeparator() & btxt(1) & UiStrings.ValueSeparator() & btxt(2) & UiStrings.ValueSeparator() & btxt(3) & UiStrings.ValueSeparator() & btxt(4) & UiStrings.ValueSeparator() & btxt(5)
                            End If
                        Else : dtgparmodel.Rows(ColCont).Cells(2).Value = Catalog.Groups(kk).Entries(ci).Value
                        End If
                    Else : dtgparmodel.Rows(ColCont).Cells(2).Value = Catalog.Groups(kk).Entries(ci).Value
                    End If

                Else
                    ' ccol is not reset between the two grids, so template combos take the slots
                    ' after the parameter combos.
                    _comboCells(ccol).FlatStyle = FlatStyle.Popup
                    _comboCells(ccol).Style.ForeColor = Color.Navy
                    _comboCells(ccol).Items.AddRange(Catalog.Groups(kk).Entries(ci).Options)
                    ' The stored value is an index into the options; a value past the end selects
                    ' the first option. Options must hold at least one item.
                    If Val(Catalog.Groups(kk).Entries(ci).Value) < _comboCells(ccol).Items.Count Then
                        _comboCells(ccol).Value = _comboCells(ccol).Items(Val(Catalog.Groups(kk).Entries(ci).Value))
                    Else : _comboCells(ccol).Value = _comboCells(ccol).Items(0)
                    End If

                    ' Offset kinds map stored values 11 to 19 onto value minus 11 plus
                    ' IndexOffset, e.g. 13 with offset 2 selects item 4. Other values are used as
                    ' given. An index past the list keeps the earlier selection.
                    If InStr(Catalog.Groups(kk).Entries(ci).Kind, UiStrings.OffsetKind()) Then        ' version V 2.0.9.2
                        If Val(Catalog.Groups(kk).Entries(ci).Value) > 10 And Val(Catalog.Groups(kk).Entries(ci).Value) < 20 Then
                            idx = Val(Catalog.Groups(kk).Entries(ci).Value) - 11 + AppState.IndexOffset
                        Else : idx = Val(Catalog.Groups(kk).Entries(ci).Value)
                        End If
                        If idx < _comboCells(ccol).Items.Count Then
                            _comboCells(ccol).Value = _comboCells(ccol).Items(idx)
                        End If
                    End If

                    ' Replaces the plain cell in column 2 with the combo.
                    dtgparmodel.Rows(ColCont).Cells(2) = _comboCells(ccol)

                    ccol = ccol + 1
                End If

                ' IF HAS PARAMETER NOTES, CREATE A TOOL TIP
                If InStr(dtgparmodel.Rows(ColCont).Cells(1).Value.ToString, UiStrings.NoteMarker()) > 0 Then dtgparmodel.Rows(ColCont).Cells(1).ToolTipText = AppState.NoteToolTip
                ' Checked after the note marker, so the warning tooltip wins when a name has both.
                If InStr(dtgparmodel.Rows(ColCont).Cells(1).Value.ToString, UiStrings.WarningMarker()) > 0 Then dtgparmodel.Rows(ColCont).Cells(1).ToolTipText = AppState.WarningToolTip
                ' Equals the row index, since the grid was cleared and every entry adds exactly
                ' one row.
                ColCont = ColCont + 1
            Next
        Next

        ResolveTypeFlag()

        '*********************************************************************************
        ' PART FO THE PARAMETER MODELS LIST IN CONFIGURATION TAB
        '*********************************************************************************

        ' INITIALISE FOR THE CONFIGURATION PART
        ColCont = 0
        dtgpartamodel.Rows.Clear()
        For kk = 0 To (FormTemplates.Templates.Count - 1)
            dlt = 1

            For ci = 0 To UBound(FormTemplates.Templates(kk).Entries)

                dtgpartamodel.Rows.Add(1)     ' Add the row and sets the height
                dtgpartamodel.Rows(ColCont).Height = 26

                ' INSERT THE PARAMETER NAME
                dtgpartamodel.Rows(ColCont).Cells(1).Value = FormTemplates.Templates(kk).Name & UiStrings.NameSeparator() & FormTemplates.Templates(kk).Entries(ci).Name

                ' INSERT THE PARAMETER STATE
                If LCase(FormTemplates.Templates(kk).Entries(ci).Kind).Trim = UiStrings.StateKind() Then
                    dlt = Val(FormTemplates.Templates(kk).Entries(ci).Value)
                    ' Unlike the parameter grid, only state 0 counts as off here, and group 0 can
                    ' show the off icon.
                    If dlt = 0 Then
                        dtgpartamodel.Rows(ColCont).Cells(0).Value = picStateOff.Image
                    Else
                        dtgpartamodel.Rows(ColCont).Cells(0).Value = picStateOn.Image
                    End If
                Else : dtgpartamodel.Rows(ColCont).Cells(0).Value = picStateNone.Image
                End If

                'IF NOT PRINT THE HIDDEN VALUES
                If dlt = 0 Then
                    ' Entry 0 of an off template stays visible.
                    If (ci > 0) Then dtgpartamodel.Rows(ColCont).Visible = False
                Else
                    ' Version 2 hides entries 6 to 9 regardless of their own flag.
                    If (AppState.ProtocolVersion = 2) And ci = 6 Then
                        dtgpartamodel.Rows(ColCont).Visible = False
                    ElseIf (AppState.ProtocolVersion = 2) And ci = 7 Then
                        dtgpartamodel.Rows(ColCont).Visible = False
                    ElseIf (AppState.ProtocolVersion = 2) And ci = 8 Then
                        dtgpartamodel.Rows(ColCont).Visible = False
                    ElseIf (AppState.ProtocolVersion = 2) And ci = 9 Then
                        dtgpartamodel.Rows(ColCont).Visible = False
                    Else
                        dtgpartamodel.Rows(ColCont).Visible = FormTemplates.Templates(kk).Entries(ci).Visible
                    End If
                End If

                If IsNothing(FormTemplates.Templates(kk).Entries(ci).Options) Then       ' IF IS A FIXED VALUE
                    dtgpartamodel.Rows(ColCont).Cells(2).Style.ForeColor = Color.Navy
                    dtgpartamodel.Rows(ColCont).Cells(2).Value = FormTemplates.Templates(kk).Entries(ci).Value
                Else
                    _comboCells(ccol).FlatStyle = FlatStyle.Popup
                    _comboCells(ccol).Style.ForeColor = Color.Navy
                    _comboCells(ccol).Items.AddRange(FormTemplates.Templates(kk).Entries(ci).Options)
                    If Val(FormTemplates.Templates(kk).Entries(ci).Value) < _comboCells(ccol).Items.Count Then
                        _comboCells(ccol).Value = _comboCells(ccol).Items(Val(FormTemplates.Templates(kk).Entries(ci).Value))
                    Else : _comboCells(ccol).Value = _comboCells(ccol).Items(0)
                    End If

                    If InStr(FormTemplates.Templates(kk).Entries(ci).Kind, UiStrings.OffsetKind()) Then        ' version V 2.0.9.2
                        If Val(FormTemplates.Templates(kk).Entries(ci).Value) > 10 And Val(FormTemplates.Templates(kk).Entries(ci).Value) < 20 Then
                            idx = Val(FormTemplates.Templates(kk).Entries(ci).Value) - 11 + AppState.IndexOffset
                        Else : idx = Val(FormTemplates.Templates(kk).Entries(ci).Value)
                        End If
                        If idx < _comboCells(ccol).Items.Count Then
                            _comboCells(ccol).Value = _comboCells(ccol).Items(idx)
                        End If
                    End If

                    ' Common kinds store the option text rather than an index. This overrides the
                    ' index selection above, and text not in the list shows the no-change text
                    ' instead.
                    If InStr(FormTemplates.Templates(kk).Entries(ci).Kind, UiStrings.CommonKind()) Then    '  VALUES COMMON WITH THE PARAMETER LIST
                        If _comboCells(ccol).Items.IndexOf(FormTemplates.Templates(kk).Entries(ci).Value) >= 0 Then
                            _comboCells(ccol).Value = FormTemplates.Templates(kk).Entries(ci).Value
                        Else
                            _comboCells(ccol).Value = UiStrings.NoChangeText()  'NÃO ALTERAR
                        End If
                    End If

                    dtgpartamodel.Rows(ColCont).Cells(2) = _comboCells(ccol)

                    ccol = ccol + 1
                End If

                ' IF HAS PARAMETER NOTES, CREATE A TOOL TIP
                If InStr(dtgpartamodel.Rows(ColCont).Cells(1).Value.ToString, UiStrings.ConfigNoteMarker()) > 0 Then dtgpartamodel.Rows(ColCont).Cells(1).ToolTipText = AppState.ConfigNoteToolTip
                ColCont = ColCont + 1
            Next
        Next
        ' FIM VERSION 2.0.B & C
        AppState.ModelRow2Value = Trim(dtgparmodel.Rows(2).Cells(2).Value.ToString)
        ' Row indexes count hidden rows. The parameter grid must hold at least 20 rows or these
        ' reads throw.
        AppState.ModelRow19Value = Trim(dtgparmodel.Rows(19).Cells(2).Value.ToString)

        Return 0
    End Function

#End Region

    ' FILL THE SERIAL VIEW GRID PARAMETERS
    Private Function FillIndexedRows() As Integer

        dtgsvparam.Rows.Clear()
        Dim lstd As UInteger

        ' Device type 6 leaves the grid empty.
        If AppState.DeviceType <> 6 Then

            For LKK = 0 To AppState.IoInRows.Count - 1

                ' Stops at the first parameter with no address or an address of 0 or less, or when
                ' the mode list for the protocol mode is missing. Later parameters are not shown.
                If (IsNothing(AppState.IoInRows(LKK).Address)) OrElse (Val(AppState.IoInRows(LKK).Address) <= 0) OrElse (IsNothing(AppState.DeviceModes(AppState.DeviceType).BasicModes) And AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 0) OrElse (IsNothing(AppState.DeviceModes(AppState.DeviceType).ExtendedModes) And AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 1) Then Exit For

                ' Adds a row only when the index is not yet covered.
                If LKK >= dtgsvparam.Rows.Count Then dtgsvparam.Rows.Add(1)
                dtgsvparam.Rows(LKK).Height = 26
                dtgsvparam.Rows(LKK).DefaultCellStyle.BackColor = Color.White
                dtgsvparam.Rows(LKK).Cells(0).Value = Format(LKK + 1, UiStrings.IndexFormat())

                Dim cmb As New DataGridViewComboBoxCell
                cmb.FlatStyle = FlatStyle.Popup
                With cmb
                    .Style.ForeColor = Color.Navy
                    .Items.Clear()
                    .Items.AddRange(AppState.TypeNames)
                    ' TypeIndex must be valid for both TypeNames and TypeDescriptions.
                    .Value = AppState.TypeNames(AppState.IoInRows(LKK).TypeIndex)
                End With
                dtgsvparam.Rows(LKK).Cells(1) = cmb
                dtgsvparam.Rows(LKK).Cells(2).Value = AppState.TypeDescriptions(AppState.IoInRows(LKK).TypeIndex)
                dtgsvparam.Rows(LKK).Cells(3).Value = AppState.IoInRows(LKK).Address.ToString

                Dim cmb1 As New DataGridViewComboBoxCell
                cmb1.FlatStyle = FlatStyle.Popup
                cmb1.Style.ForeColor = Color.Navy
                cmb1.Items.Clear()

                ' Any protocol mode other than 0 uses the extended list.
                If AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 0 Then
                    cmb1.Items.AddRange(AppState.DeviceModes(AppState.DeviceType).BasicModes)
                    ' An out-of-range mode is reset to 0 in the stored parameter, not just in the
                    ' display.
                    If AppState.IoInRows(LKK).ModeIndex >= AppState.DeviceModes(AppState.DeviceType).BasicModes.Length Then AppState.IoInRows(LKK).ModeIndex = 0
                Else
                    cmb1.Items.AddRange(AppState.DeviceModes(AppState.DeviceType).ExtendedModes)
                    If AppState.IoInRows(LKK).ModeIndex >= AppState.DeviceModes(AppState.DeviceType).ExtendedModes.Length Then AppState.IoInRows(LKK).ModeIndex = 0
                End If
                cmb1.Value = cmb1.Items(AppState.IoInRows(LKK).ModeIndex)
                dtgsvparam.Rows(LKK).Cells(4) = cmb1

                ' A zero value under this mode is written back as 1 to the stored parameter.
                If Val(AppState.IoInRows(LKK).DataValue) = 0 And Trim(dtgsvparam.Rows(LKK).Cells(4).Value) = UiStrings.DefaultOneMode() Then AppState.IoInRows(LKK).DataValue = 1

                If AppState.DeviceType = 19 Then
                    ' Val returns a Double; the conversion rounds fractions to a whole number.
                    lstd = Val(AppState.IoInRows(LKK).DataValue)
                    dtgsvparam.Rows(LKK).Cells(5).Value = lstd.ToString(UiStrings.ValueFormat())
                Else : dtgsvparam.Rows(LKK).Cells(5).Value = AppState.IoInRows(LKK).DataValue.ToString
                End If
                dtgsvparam.Columns(6).Visible = (AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 1)

                If dtgsvparam.Columns(6).Visible Then
                    ' An invalid format index falls back to the format of parameter 2 when that one
                    ' is valid; otherwise the cell stays empty.
                    If (AppState.IoInRows(LKK).FormatIndex >= 0) And (AppState.IoInRows(LKK).FormatIndex <= UBound(AppState.FormatNames)) Then
                        dtgsvparam.Rows(LKK).Cells(6).Value = AppState.FormatNames(AppState.IoInRows(LKK).FormatIndex)
                    ElseIf (AppState.IoInRows(2).FormatIndex >= 0) And (AppState.IoInRows(2).FormatIndex <= UBound(AppState.FormatNames)) Then
                        dtgsvparam.Rows(LKK).Cells(6).Value = AppState.FormatNames(AppState.IoInRows(2).FormatIndex)
                    End If
                End If

                dtgsvparam.Columns(7).Visible = (AppState.DeviceType = 18)
                ' Device type 18 shows the raw format number as well.
                If dtgsvparam.Columns(7).Visible Then dtgsvparam.Rows(LKK).Cells(7).Value = AppState.IoInRows(LKK).FormatIndex

            Next
        End If

        Return 0
    End Function

    ' Function to fill the cell values
    Private Function FillParameterRow(ByRef dtgr As DataGridView, idx As Integer, row As Integer, col As Integer) As Integer

        Dim tmp As Integer
        Dim dtxt As String
        ' Uses four adjacent columns from col: code combo, address, value, format.
        Dim cmb2 As Integer = col + 1
        Dim cmb3 As Integer = col + 2
        Dim cmb4 As Integer = col + 3
        Dim CelCarr As New DataGridViewComboBoxCell
        With CelCarr
            .FlatStyle = FlatStyle.Popup
            .Style.ForeColor = Color.Navy
            .Items.Clear()
        End With
        tmp = PopulateComboItems(CelCarr)

        ' Its result is what this function returns.
        Dim res As Integer = SetComboCellValue(AppState.PLCAddr(row).AddrType, CelCarr)
        dtgr.Rows(row).Cells(col) = CelCarr

        ' Codes below 101 show an address and a described value. Codes from 101 up show address 0.
        If AppState.PLCAddr(row).AddrType < 101 Then
            If AppState.DeviceType = 12 And AppState.PLCAddr(row).AddrType = 6 Then
                ' For device 12 code 6 the address is described and the raw value goes in the
                ' value column.
                dtxt = AppState.FormatAddressValue(AppState.DeviceType, AppState.PLCAddr(row).AddrType, AppState.PLCAddr(row).AddrValue, AppState.PLCAddr(row).BitIndex, AppState.PLCAddr(row).StateIndex)
                dtgr.Rows(row).Cells(cmb2).Value = dtxt
                dtgr.Rows(row).Cells(cmb3).Value = AppState.PLCAddr(row).DataValue
            Else
                If IsNothing(AppState.PLCAddr(row).AddrValue) Then
                    ' A missing address is stored back as 0.
                    AppState.PLCAddr(row).AddrValue = 0
                End If
                dtgr.Rows(row).Cells(cmb2).Value = AppState.PLCAddr(row).AddrValue.ToString
                dtxt = AppState.FormatAddressValue(AppState.DeviceType, AppState.PLCAddr(row).AddrType, AppState.PLCAddr(row).DataValue, AppState.PLCAddr(row).BitIndex, AppState.PLCAddr(row).StateIndex)
                ' Device 2, code 0, with a non-zero protocol shows the value followed by the
                ' address in brackets.
                If AppState.DeviceType = 2 And AppState.DeviceInfo(AppState.DeviceType).ProtocolMode <> 0 And AppState.PLCAddr(row).AddrType = 0 And Len(AppState.PLCAddr(row).AddrValue.ToString) > 0 Then dtxt = AppState.PLCAddr(row).DataValue & UiStrings.OpenBracket() & AppState.PLCAddr(row).AddrValue & UiStrings.CloseBracket()
                dtgr.Rows(row).Cells(cmb3).Value = dtxt
            End If
        Else
            dtgr.Rows(row).Cells(cmb2).Value = 0
            tmp = 1
            ' Code 101 outside group 3 shows 0 below 64000, e.g. 500 shows 0 and 64000 shows as
            ' is.
            If AppState.PLCAddr(row).AddrType = 101 And idx <> 3 And Val(AppState.PLCAddr(row).DataValue) < 64000 Then tmp = 0 ' version 1.3.2.c
            ' In group 3, code 101 shows 0 for protocols 1, 3 and 9.
            If AppState.PLCAddr(row).AddrType = 101 And idx = 3 And (AppState.DeviceConfig.Protocol = 1 Or AppState.DeviceConfig.Protocol = 3 Or AppState.DeviceConfig.Protocol = 9) Then tmp = -1 ' version 1.3.2.c
            ' Codes 103, 104 and 106 always show 0.
            If AppState.PLCAddr(row).AddrType = 103 Or AppState.PLCAddr(row).AddrType = 104 Or AppState.PLCAddr(row).AddrType = 106 Then tmp = -2
            If tmp <= 0 Then
                dtgr.Rows(row).Cells(cmb3).Value = 0
            Else : dtgr.Rows(row).Cells(cmb3).Value = AppState.PLCAddr(row).DataValue
            End If

            If AppState.PLCAddr(row).AddrType = 103 Or AppState.PLCAddr(row).AddrType = 104 Or AppState.PLCAddr(row).AddrType = 106 Then
                ' These codes also take their label from the label table of group 1 to 4. Any
                ' other group keeps the label.
                If idx = 1 Then dtgr.Rows(row).Cells(1).Value = AppState.RowTypes(8)
                If idx = 2 Then dtgr.Rows(row).Cells(1).Value = AppState.ItemTypeNames(9)
                If idx = 3 Then dtgr.Rows(row).Cells(1).Value = AppState.DetailTypeNames(4)
                If idx = 4 Then dtgr.Rows(row).Cells(1).Value = AppState.UrlTypeNames(12)
            End If
        End If

        ' Column-wide settings, reapplied on every row call.
        If AppState.DeviceType = 18 Then dtgr.Columns(cmb3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        If AppState.DeviceType = 19 Then dtgr.Columns(cmb3).SortMode = DataGridViewColumnSortMode.NotSortable

        ' An invalid format shows FormatNames(1).
        If (AppState.PLCAddr(row).StateIndex >= 0) And (AppState.PLCAddr(row).StateIndex <= UBound(AppState.FormatNames)) Then
            dtgr.Rows(row).Cells(cmb4).Value = AppState.FormatNames(AppState.PLCAddr(row).StateIndex)
        Else : dtgr.Rows(row).Cells(cmb4).Value = AppState.FormatNames(1)
        End If
        Return res

    End Function

    Private Function LoadSettingsToControls() As Integer

        SqlServerBox.Text = AppState.SqlConfig.Server
        SqlPortBox.Text = AppState.SqlConfig.Port.ToString
        SqlDatabaseBox.Text = AppState.SqlConfig.Database
        SqlUserBox.Text = AppState.SqlConfig.User
        SqlPasswordBox.Text = AppState.SqlConfig.Password
        SqlAutoColumnCheckBox.Checked = AppState.SqlConfig.AutoColumn <> 0
        ' Out-of-range types are reset in the stored settings before use. SelectedIndex throws for
        ' an index outside the items, so the combo needs four entries.
        If (AppState.SqlConfig.DbType < 0 Or AppState.SqlConfig.DbType > 3) Then AppState.SqlConfig.DbType = 0 ' VERSION 2.0.2.1
        SqlDbTypeComboBox.SelectedIndex = AppState.SqlConfig.DbType
        MysqlPeriodBox.Text = AppState.SqlConfig.Period.ToString
        ' Only bit 0 of Options drives this box.
        SqlAutoByKeyCheckBox.Checked = (AppState.SqlConfig.Options And 1) > 0
        SqlServer2Box.Text = AppState.SqlConfig.Server2
        SqlUser2Box.Text = AppState.SqlConfig.User2
        SqlKey2Box.Text = AppState.SqlConfig.Key2
        SqlPort2Box.Text = AppState.SqlConfig.Port2.ToString

        '**********************************************************************
        ' sql
        '**********************************************************************
        SqlStrModeComboBox.SelectedIndex = 0
        SqlStrModeComboBox.Tag = -1

        ' FILL THE SQL DATAGRID
        Fill_SqlGrd()   ' FILL THE SQL DATAGRID

        Return 0
    End Function

End Class
End Namespace
