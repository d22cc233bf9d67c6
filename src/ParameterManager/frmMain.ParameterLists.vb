' Fills the form's grids and setting controls from loaded application state. LoadParameterGrids
' turns each catalog group into rows of dtgparmodel and each form template into rows of
' dtgpartamodel. For each row it picks a tree image and a visibility from the group's state entry,
' then shows either a plain value or a combo cell from the shared _comboCells pool, and at the end
' it caches two parameter values in AppState. FillIndexedRows builds the serial view grid from
' AppState.IoInRows, and FillParameterRow renders one address row of a caller's grid from
' AppState.PLCAddr. LoadSettingsToControls copies the SQL settings into the form's boxes and then
' calls FillSqlGrid. _comboCells must be sized before LoadParameterGrids runs, because its upper
' bound sets how many combo cells both grids can use together.
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Pool of combo cells shared by both grids. Each entry that has an option list takes the next
    ''' slot in order, first in the parameter grid and then in the template grid.
    ''' </summary>
    Dim _comboCells() As DataGridViewComboBoxCell

#Region " FILL THE PARAMETER LIST CONTROLS "
    ''' <summary>
    ''' Rebuilds both grids from scratch and always returns 0. rowIndex runs on across all groups,
    ''' so the grid row of an entry depends on the entry counts of every earlier group.
    ''' </summary>
    Private Function LoadParameterGrids() As Integer 'INTRODUZIDA VERSÃO 2.0.5

        Dim kk As Integer, entryIndex As Integer
        Dim lastSlot As Integer = 0

        Dim comboSlot As Integer = 0
        Dim rowIndex As Integer = 0

        Dim valueParts() As String
        Dim optionIndex As Integer
        ' State of the current group. It is reset to 1 at the start of each group and replaced
        ' only when an entry of the state kind is read, so entries before that entry are laid out
        ' as state 1.
        Dim groupState As Integer

        ' Every old cell is dropped and a fresh one is created for each slot. Items.AddRange
        ' appends, so reusing old cells would pile up options from earlier loads.
        Array.Clear(_comboCells, 0, _comboCells.Count)     ' CLEAR THE ARRAY OF DATAGRIDCOMBO DA MODEL

        lastSlot = UBound(_comboCells)      ' CREATE A COMBO ARRAY
        ' kk starts at 0 as a fresh local Integer, so every slot from 0 to lastSlot gets a new
        ' cell.
        While (kk <= lastSlot)
            _comboCells(kk) = New DataGridViewComboBoxCell
            kk = kk + 1
        End While

        dtgparmodel.Rows.Clear()
        For kk = 0 To (Catalog.Groups.Count - 1)
            ' With protocol version 2 only groups 0 to 2 are listed, and later groups are skipped
            ' entirely.
            If AppState.ProtocolVersion = 2 And kk > 2 Then Exit For
            groupState = 1

            For entryIndex = 0 To UBound(Catalog.Groups(kk).Entries)

                ' Rows.Add(1) appends one row to the cleared grid, so rowIndex always points at
                ' the row just added.
                dtgparmodel.Rows.Add(1)     ' Add the row and sets the height
                dtgparmodel.Rows(rowIndex).Height = 26

                ' INSERT THE PARAMETER NAME
                dtgparmodel.Rows(rowIndex).Cells(1).Value = Catalog.Groups(kk).Name & UiStrings.Separator() & Catalog.Groups(kk).Entries(entryIndex).Name

                ' INSERT THE PARAMETER STATE
                If LCase(Catalog.Groups(kk).Entries(entryIndex).Kind).Trim = UiStrings.StateKind() Then
                    ' Val reads the leading number of the stored value. A non-numeric value gives
                    ' 0 and therefore takes the collapsed path below.
                    groupState = Val(Catalog.Groups(kk).Entries(entryIndex).Value)
                    ' States 0 and 3 show the right-pointing image; any other state shows the
                    ' minus image. Group 0 always shows the minus image, whatever its state.
                    If (groupState = 0 Or groupState = 3) And kk > 0 Then
                        dtgparmodel.Rows(rowIndex).Cells(0).Value = imgTreeRight.Image
                    Else : dtgparmodel.Rows(rowIndex).Cells(0).Value = imgTreeMinus.Image
                    End If
                Else : dtgparmodel.Rows(rowIndex).Cells(0).Value = picStateNone.Image
                End If

                'IF NOT PRINT THE HIDDEN VALUES
                If (groupState = 0 Or groupState = 3) And kk > 0 Then
                    ' New rows start visible. In a collapsed group only entry 0 stays visible, and
                    ' state 3 also keeps entry 2. For example, state 0 hides entries 1, 2, 3 and
                    ' on, while state 3 hides 1, 3, 4 and on.
                    If (entryIndex > 0) And (groupState <> 3 Or entryIndex <> 2) Then
                        dtgparmodel.Rows(rowIndex).Visible = False
                    End If
                    If (groupState = 3) And (entryIndex = 2) Then
                        ' The kept entry 2 of a state-3 group gets HiddenSuffix appended to its
                        ' name.
                        dtgparmodel.Rows(rowIndex).Cells(1).Value = Catalog.Groups(kk).Name & UiStrings.Separator() & Catalog.Groups(kk).Entries(entryIndex).Name & UiStrings.HiddenSuffix()
                    End If
                Else
                    ' Expanded groups check fixed indexes first. Protocol 2 forces entry 8 visible
                    ' and hides entries 13 and 14. After that, state 2 shows entries 1, 15 and 16,
                    ' and shows entry 4 only while entry 1's value equals 0. Any other entry
                    ' follows its own Visible flag.
                    If (AppState.ProtocolVersion = 2) And entryIndex = 8 Then
                        dtgparmodel.Rows(rowIndex).Visible = True
                    Else
                        If (AppState.ProtocolVersion = 2) And entryIndex >= 13 And entryIndex <= 14 Then
                            dtgparmodel.Rows(rowIndex).Visible = False
                        Else
                            If groupState = 2 And (entryIndex = 15 Or entryIndex = 16 Or entryIndex = 1 Or entryIndex = 4) Then    ' version 2.0.B, 2.0.C
                                dtgparmodel.Rows(rowIndex).Visible = True
                                If entryIndex = 4 Then
                                    dtgparmodel.Rows(rowIndex).Visible = (Catalog.Groups(kk).Entries(1).Value = 0)
                                End If
                            Else
                                dtgparmodel.Rows(rowIndex).Visible = Catalog.Groups(kk).Entries(entryIndex).Visible
                            End If
                        End If
                    End If
                End If

                ' Entries without Options get a plain navy text value in column 2; entries with
                ' Options get a pooled combo cell instead.
                If IsNothing(Catalog.Groups(kk).Entries(entryIndex).Options) Then       ' IF IS A FIXED VALUE
                    dtgparmodel.Rows(rowIndex).Cells(2).Style.ForeColor = Color.Navy

                    ' For the hex kind on device type 4, the value is split on ValueSeparator.
                    ' With at least six parts it is rebuilt from parts 0 to 5, and any later parts
                    ' are dropped. Parts 2 to 5 are shown in hex unless part 2 or part 4 equals
                    ' 16; for example, parts 0,1,10,11,12,13 become 0,1,A,B,C,D. With fewer than
                    ' six parts the raw value is shown.
                    If Catalog.Groups(kk).Entries(entryIndex).Kind = UiStrings.HexKind() And AppState.DeviceType = 4 Then
                        valueParts = Split(Catalog.Groups(kk).Entries(entryIndex).Value.ToString, UiStrings.ValueSeparator()) ' version 2.0.C
                        If UBound(valueParts) >= 5 Then
                            If Val(valueParts(2)) <> 16 And Val(valueParts(4)) <> 16 Then
                                dtgparmodel.Rows(rowIndex).Cells(2).Value = valueParts(0) & UiStrings.ValueSeparator() & valueParts(1) & UiStrings.ValueSeparator() & Hex(valueParts(2)) & UiStrings.ValueSeparator() & Hex(valueParts(3)) & UiStrings.ValueSeparator() & Hex(valueParts(4)) & UiStrings.ValueSeparator() & Hex(valueParts(5))
                            Else : dtgparmodel.Rows(rowIndex).Cells(2).Value = valueParts(0) & UiStrings.ValueSeparator() & valueParts(1) & UiStrings.ValueSeparator() & valueParts(2) & UiStrings.ValueSeparator() & valueParts(3) & UiStrings.ValueSeparator() & valueParts(4) & UiStrings.ValueSeparator() & valueParts(5)
                            End If
                        Else : dtgparmodel.Rows(rowIndex).Cells(2).Value = Catalog.Groups(kk).Entries(entryIndex).Value
                        End If
                    Else : dtgparmodel.Rows(rowIndex).Cells(2).Value = Catalog.Groups(kk).Entries(entryIndex).Value
                    End If

                Else
                    ' comboSlot is not reset between the two grids, so template combos take the slots
                    ' after the parameter combos.
                    _comboCells(comboSlot).FlatStyle = FlatStyle.Popup
                    _comboCells(comboSlot).Style.ForeColor = Color.Navy
                    _comboCells(comboSlot).Items.AddRange(Catalog.Groups(kk).Entries(entryIndex).Options)
                    ' The numeric value is used as the item index, and an index past the list
                    ' selects item 0. For example, value 2 with five options selects item 2, while
                    ' value 7 selects item 0.
                    If Val(Catalog.Groups(kk).Entries(entryIndex).Value) < _comboCells(comboSlot).Items.Count Then
                        _comboCells(comboSlot).Value = _comboCells(comboSlot).Items(Val(Catalog.Groups(kk).Entries(entryIndex).Value))
                    Else : _comboCells(comboSlot).Value = _comboCells(comboSlot).Items(0)
                    End If

                    ' Offset kinds map stored values 11 to 19 onto value minus 11 plus
                    ' OffsetBase, e.g. 13 with offset 2 selects item 4. Other values are used as
                    ' given. An index past the list keeps the earlier selection.
                    If InStr(Catalog.Groups(kk).Entries(entryIndex).Kind, UiStrings.OffsetKind()) Then        ' version V 2.0.9.2
                        If Val(Catalog.Groups(kk).Entries(entryIndex).Value) > 10 And Val(Catalog.Groups(kk).Entries(entryIndex).Value) < 20 Then
                            optionIndex = Val(Catalog.Groups(kk).Entries(entryIndex).Value) - 11 + AppState.OffsetBase
                        Else : optionIndex = Val(Catalog.Groups(kk).Entries(entryIndex).Value)
                        End If
                        If optionIndex < _comboCells(comboSlot).Items.Count Then
                            _comboCells(comboSlot).Value = _comboCells(comboSlot).Items(optionIndex)
                        End If
                    End If

                    ' The pooled cell replaces the grid's default cell in column 2 of this row.
                    dtgparmodel.Rows(rowIndex).Cells(2) = _comboCells(comboSlot)

                    comboSlot = comboSlot + 1
                End If

                ' IF HAS PARAMETER NOTES, CREATE A TOOL TIP
                If InStr(dtgparmodel.Rows(rowIndex).Cells(1).Value.ToString, UiStrings.NoteMarker()) > 0 Then dtgparmodel.Rows(rowIndex).Cells(1).ToolTipText = AppState.NoteToolTip
                ' This check runs after the note check, so a name that holds both markers ends up
                ' with the warning tooltip.
                If InStr(dtgparmodel.Rows(rowIndex).Cells(1).Value.ToString, UiStrings.WarningMarker()) > 0 Then dtgparmodel.Rows(rowIndex).Cells(1).ToolTipText = AppState.WarningToolTip
                rowIndex = rowIndex + 1
            Next
        Next

        ' Called once, after every parameter row exists and before the template grid is built.
        ResolveTypeFlag()

        '*********************************************************************************
        ' PART FO THE PARAMETER MODELS LIST IN CONFIGURATION TAB
        '*********************************************************************************

        ' INITIALISE FOR THE CONFIGURATION PART
        rowIndex = 0
        ' The template grid follows the same pattern with simpler rules. Only state 0 collapses,
        ' group 0 gets no exemption, and there is no hex handling.
        dtgpartamodel.Rows.Clear()
        For kk = 0 To (FormTemplates.Templates.Count - 1)
            groupState = 1

            For entryIndex = 0 To UBound(FormTemplates.Templates(kk).Entries)

                dtgpartamodel.Rows.Add(1)     ' Add the row and sets the height
                dtgpartamodel.Rows(rowIndex).Height = 26

                ' INSERT THE PARAMETER NAME
                dtgpartamodel.Rows(rowIndex).Cells(1).Value = FormTemplates.Templates(kk).Name & UiStrings.Separator() & FormTemplates.Templates(kk).Entries(entryIndex).Name

                ' INSERT THE PARAMETER STATE
                If LCase(FormTemplates.Templates(kk).Entries(entryIndex).Kind).Trim = UiStrings.StateKind() Then
                    ' As in the parameter grid, a non-numeric state reads as 0 and collapses the
                    ' template.
                    groupState = Val(FormTemplates.Templates(kk).Entries(entryIndex).Value)
                    If groupState = 0 Then
                        dtgpartamodel.Rows(rowIndex).Cells(0).Value = imgTreeRight.Image
                    Else
                        dtgpartamodel.Rows(rowIndex).Cells(0).Value = imgTreeMinus.Image
                    End If
                Else : dtgpartamodel.Rows(rowIndex).Cells(0).Value = picStateNone.Image
                End If

                'IF NOT PRINT THE HIDDEN VALUES
                If groupState = 0 Then
                    If (entryIndex > 0) Then dtgpartamodel.Rows(rowIndex).Visible = False
                Else
                    ' With protocol version 2, entries 6 to 9 of an expanded template are always
                    ' hidden; other entries follow their own Visible flag.
                    If (AppState.ProtocolVersion = 2) And entryIndex = 6 Then
                        dtgpartamodel.Rows(rowIndex).Visible = False
                    ElseIf (AppState.ProtocolVersion = 2) And entryIndex = 7 Then
                        dtgpartamodel.Rows(rowIndex).Visible = False
                    ElseIf (AppState.ProtocolVersion = 2) And entryIndex = 8 Then
                        dtgpartamodel.Rows(rowIndex).Visible = False
                    ElseIf (AppState.ProtocolVersion = 2) And entryIndex = 9 Then
                        dtgpartamodel.Rows(rowIndex).Visible = False
                    Else
                        dtgpartamodel.Rows(rowIndex).Visible = FormTemplates.Templates(kk).Entries(entryIndex).Visible
                    End If
                End If

                If IsNothing(FormTemplates.Templates(kk).Entries(entryIndex).Options) Then       ' IF IS A FIXED VALUE
                    dtgpartamodel.Rows(rowIndex).Cells(2).Style.ForeColor = Color.Navy
                    dtgpartamodel.Rows(rowIndex).Cells(2).Value = FormTemplates.Templates(kk).Entries(entryIndex).Value
                Else
                    _comboCells(comboSlot).FlatStyle = FlatStyle.Popup
                    _comboCells(comboSlot).Style.ForeColor = Color.Navy
                    _comboCells(comboSlot).Items.AddRange(FormTemplates.Templates(kk).Entries(entryIndex).Options)
                    If Val(FormTemplates.Templates(kk).Entries(entryIndex).Value) < _comboCells(comboSlot).Items.Count Then
                        _comboCells(comboSlot).Value = _comboCells(comboSlot).Items(Val(FormTemplates.Templates(kk).Entries(entryIndex).Value))
                    Else : _comboCells(comboSlot).Value = _comboCells(comboSlot).Items(0)
                    End If

                    If InStr(FormTemplates.Templates(kk).Entries(entryIndex).Kind, UiStrings.OffsetKind()) Then        ' version V 2.0.9.2
                        If Val(FormTemplates.Templates(kk).Entries(entryIndex).Value) > 10 And Val(FormTemplates.Templates(kk).Entries(entryIndex).Value) < 20 Then
                            optionIndex = Val(FormTemplates.Templates(kk).Entries(entryIndex).Value) - 11 + AppState.OffsetBase
                        Else : optionIndex = Val(FormTemplates.Templates(kk).Entries(entryIndex).Value)
                        End If
                        If optionIndex < _comboCells(comboSlot).Items.Count Then
                            _comboCells(comboSlot).Value = _comboCells(comboSlot).Items(optionIndex)
                        End If
                    End If

                    ' For the common kind, the stored value is selected directly when it matches
                    ' an item; otherwise NoChangeText is shown. Either way this overrides the
                    ' index-based choice made above.
                    If InStr(FormTemplates.Templates(kk).Entries(entryIndex).Kind, UiStrings.CommonKind()) Then    '  VALUES COMMON WITH THE PARAMETER LIST
                        If _comboCells(comboSlot).Items.IndexOf(FormTemplates.Templates(kk).Entries(entryIndex).Value) >= 0 Then
                            _comboCells(comboSlot).Value = FormTemplates.Templates(kk).Entries(entryIndex).Value
                        Else
                            _comboCells(comboSlot).Value = UiStrings.NoChangeText()  'NÃO ALTERAR
                        End If
                    End If

                    dtgpartamodel.Rows(rowIndex).Cells(2) = _comboCells(comboSlot)

                    comboSlot = comboSlot + 1
                End If

                ' IF HAS PARAMETER NOTES, CREATE A TOOL TIP
                If InStr(dtgpartamodel.Rows(rowIndex).Cells(1).Value.ToString, UiStrings.ConfigNoteMarker()) > 0 Then dtgpartamodel.Rows(rowIndex).Cells(1).ToolTipText = AppState.ConfigNoteToolTip
                rowIndex = rowIndex + 1
            Next
        Next
        ' FIM VERSION 2.0.B & C
        AppState.ModelRow2Value = Trim(dtgparmodel.Rows(2).Cells(2).Value.ToString)
        AppState.ModelRow19Value = Trim(dtgparmodel.Rows(19).Cells(2).Value.ToString)

        Return 0
    End Function

#End Region

    ' FILL THE SERIAL VIEW GRID PARAMETERS
    Private Function FillIndexedRows() As Integer

        ' Device type 6 leaves the grid cleared and empty. Always returns 0.
        dtgsvparam.Rows.Clear()
        Dim dataValue As UInteger

        If AppState.DeviceType <> 6 Then

            For rowIndex = 0 To AppState.IoInRows.Count - 1

                ' The loop stops at the first row whose address is missing or not positive, so
                ' later rows are never shown. It also stops when the mode list needed for the
                ' device's protocol mode is missing: BasicModes for mode 0, ExtendedModes for mode
                ' 1.
                If (IsNothing(AppState.IoInRows(rowIndex).Address)) OrElse (Val(AppState.IoInRows(rowIndex).Address) <= 0) OrElse (IsNothing(AppState.DeviceModes(AppState.DeviceType).BasicModes) And AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 0) OrElse (IsNothing(AppState.DeviceModes(AppState.DeviceType).ExtendedModes) And AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 1) Then Exit For

                ' A row is added only when rowIndex has no row yet.
                If rowIndex >= dtgsvparam.Rows.Count Then dtgsvparam.Rows.Add(1)
                dtgsvparam.Rows(rowIndex).Height = 26
                dtgsvparam.Rows(rowIndex).DefaultCellStyle.BackColor = Color.White
                dtgsvparam.Rows(rowIndex).Cells(0).Value = Format(rowIndex + 1, UiStrings.IndexFormat())

                Dim typeCell As New DataGridViewComboBoxCell
                typeCell.FlatStyle = FlatStyle.Popup
                With typeCell
                    .Style.ForeColor = Color.Navy
                    .Items.Clear()
                    .Items.AddRange(AppState.TypeNames)
                    ' TypeIndex indexes both TypeNames and TypeDescriptions, so it must be in
                    ' range for both arrays.
                    .Value = AppState.TypeNames(AppState.IoInRows(rowIndex).TypeIndex)
                End With
                dtgsvparam.Rows(rowIndex).Cells(1) = typeCell
                dtgsvparam.Rows(rowIndex).Cells(2).Value = AppState.TypeDescriptions(AppState.IoInRows(rowIndex).TypeIndex)
                dtgsvparam.Rows(rowIndex).Cells(3).Value = AppState.IoInRows(rowIndex).Address.ToString

                Dim modeCell As New DataGridViewComboBoxCell
                modeCell.FlatStyle = FlatStyle.Popup
                modeCell.Style.ForeColor = Color.Navy
                modeCell.Items.Clear()

                If AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 0 Then
                    modeCell.Items.AddRange(AppState.DeviceModes(AppState.DeviceType).BasicModes)
                    ' A mode index past the list is reset to 0 in AppState itself, so the
                    ' correction lasts beyond this display.
                    If AppState.IoInRows(rowIndex).ModeIndex >= AppState.DeviceModes(AppState.DeviceType).BasicModes.Length Then AppState.IoInRows(rowIndex).ModeIndex = 0
                Else
                    modeCell.Items.AddRange(AppState.DeviceModes(AppState.DeviceType).ExtendedModes)
                    If AppState.IoInRows(rowIndex).ModeIndex >= AppState.DeviceModes(AppState.DeviceType).ExtendedModes.Length Then AppState.IoInRows(rowIndex).ModeIndex = 0
                End If
                modeCell.Value = modeCell.Items(AppState.IoInRows(rowIndex).ModeIndex)
                dtgsvparam.Rows(rowIndex).Cells(4) = modeCell

                ' A zero data value under the DefaultOneMode mode is rewritten to 1 in AppState
                ' before it is shown.
                If Val(AppState.IoInRows(rowIndex).DataValue) = 0 And Trim(dtgsvparam.Rows(rowIndex).Cells(4).Value) = UiStrings.DefaultOneMode() Then AppState.IoInRows(rowIndex).DataValue = 1

                ' Device type 19 parses the data value to UInteger and formats it with
                ' ValueFormat; other types show the stored text.
                If AppState.DeviceType = 19 Then
                    dataValue = Val(AppState.IoInRows(rowIndex).DataValue)
                    dtgsvparam.Rows(rowIndex).Cells(5).Value = dataValue.ToString(UiStrings.ValueFormat())
                Else : dtgsvparam.Rows(rowIndex).Cells(5).Value = AppState.IoInRows(rowIndex).DataValue.ToString
                End If
                ' Column visibility is set on every pass of the loop. If no rows are added,
                ' columns 6 and 7 keep their earlier visibility.
                dtgsvparam.Columns(6).Visible = (AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 1)

                If dtgsvparam.Columns(6).Visible Then
                    ' An invalid format index falls back to the format of parameter 2 when that one
                    ' is valid; otherwise the cell stays empty.
                    If (AppState.IoInRows(rowIndex).FormatIndex >= 0) And (AppState.IoInRows(rowIndex).FormatIndex <= UBound(AppState.FormatNames)) Then
                        dtgsvparam.Rows(rowIndex).Cells(6).Value = AppState.FormatNames(AppState.IoInRows(rowIndex).FormatIndex)
                    ElseIf (AppState.IoInRows(2).FormatIndex >= 0) And (AppState.IoInRows(2).FormatIndex <= UBound(AppState.FormatNames)) Then
                        dtgsvparam.Rows(rowIndex).Cells(6).Value = AppState.FormatNames(AppState.IoInRows(2).FormatIndex)
                    End If
                End If

                ' For device type 18, column 7 shows the raw FormatIndex number rather than a
                ' name.
                dtgsvparam.Columns(7).Visible = (AppState.DeviceType = 18)
                If dtgsvparam.Columns(7).Visible Then dtgsvparam.Rows(rowIndex).Cells(7).Value = AppState.IoInRows(rowIndex).FormatIndex

            Next
        End If

        Return 0
    End Function

    ' Function to fill the cell values
    Private Function FillParameterRow(ByRef grid As DataGridView, gridNo As Integer, row As Integer, col As Integer) As Integer

        ' Renders one row: a code combo at col, the address at col+1, the value at col+2 and a
        ' format name at col+3. Address types below 101 show real address and value text; types
        ' 101 and above show address 0 and a value chosen below.
        Dim tmp As Integer
        Dim cellText As String
        Dim addressCol As Integer = col + 1
        Dim valueCol As Integer = col + 2
        Dim formatCol As Integer = col + 3
        Dim codeCell As New DataGridViewComboBoxCell
        With codeCell
            .FlatStyle = FlatStyle.Popup
            .Style.ForeColor = Color.Navy
            .Items.Clear()
        End With
        tmp = PopulateComboItems(codeCell)

        ' The result of SetComboCellValue is what this function returns; the result of
        ' PopulateComboItems is overwritten later.
        Dim res As Integer = SetComboCellValue(AppState.PLCAddr(row).AddrType, codeCell)
        grid.Rows(row).Cells(col) = codeCell

        If AppState.PLCAddr(row).AddrType < 101 Then
            ' For device type 12 with address type 6, AddrValue is formatted into the address
            ' column and DataValue goes raw into the value column. Other types do the reverse.
            If AppState.DeviceType = 12 And AppState.PLCAddr(row).AddrType = 6 Then
                cellText = AppState.FormatAddressValue(AppState.DeviceType, AppState.PLCAddr(row).AddrType, AppState.PLCAddr(row).AddrValue, AppState.PLCAddr(row).BitIndex, AppState.PLCAddr(row).StateIndex)
                grid.Rows(row).Cells(addressCol).Value = cellText
                grid.Rows(row).Cells(valueCol).Value = AppState.PLCAddr(row).DataValue
            Else
                ' A missing AddrValue is stored back as 0, so the ToString call below always has a
                ' value.
                If IsNothing(AppState.PLCAddr(row).AddrValue) Then
                    AppState.PLCAddr(row).AddrValue = 0
                End If
                grid.Rows(row).Cells(addressCol).Value = AppState.PLCAddr(row).AddrValue.ToString
                cellText = AppState.FormatAddressValue(AppState.DeviceType, AppState.PLCAddr(row).AddrType, AppState.PLCAddr(row).DataValue, AppState.PLCAddr(row).BitIndex, AppState.PLCAddr(row).StateIndex)
                ' For device type 2 in a nonzero protocol mode with address type 0, the formatted
                ' text is replaced by DataValue followed by AddrValue in brackets.
                If AppState.DeviceType = 2 And AppState.DeviceInfo(AppState.DeviceType).ProtocolMode <> 0 And AppState.PLCAddr(row).AddrType = 0 And Len(AppState.PLCAddr(row).AddrValue.ToString) > 0 Then cellText = AppState.PLCAddr(row).DataValue & UiStrings.OpenBracket() & AppState.PLCAddr(row).AddrValue & UiStrings.CloseBracket()
                grid.Rows(row).Cells(valueCol).Value = cellText
            End If
        Else
            grid.Rows(row).Cells(addressCol).Value = 0
            ' tmp acts as a flag: a positive value shows DataValue, zero or less shows 0. Type 101
            ' outside grid 3 shows 0 below 64000, so 500 shows 0 and 64000 shows 64000. Type 101
            ' in grid 3 with protocol 1, 3 or 9 shows 0, and types 103, 104 and 106 always show 0.
            tmp = 1
            If AppState.PLCAddr(row).AddrType = 101 And gridNo <> 3 And Val(AppState.PLCAddr(row).DataValue) < 64000 Then tmp = 0 ' version 1.3.2.c
            If AppState.PLCAddr(row).AddrType = 101 And gridNo = 3 And (AppState.DeviceConfig.Protocol = 1 Or AppState.DeviceConfig.Protocol = 3 Or AppState.DeviceConfig.Protocol = 9) Then tmp = -1 ' version 1.3.2.c
            If AppState.PLCAddr(row).AddrType = 103 Or AppState.PLCAddr(row).AddrType = 104 Or AppState.PLCAddr(row).AddrType = 106 Then tmp = -2
            If tmp <= 0 Then
                grid.Rows(row).Cells(valueCol).Value = 0
            Else : grid.Rows(row).Cells(valueCol).Value = AppState.PLCAddr(row).DataValue
            End If

            ' For these types column 1 gets a fixed type name chosen by gridNo 1 to 4. Any other
            ' gridNo leaves column 1 unchanged.
            If AppState.PLCAddr(row).AddrType = 103 Or AppState.PLCAddr(row).AddrType = 104 Or AppState.PLCAddr(row).AddrType = 106 Then
                If gridNo = 1 Then grid.Rows(row).Cells(1).Value = AppState.RowTypes(8)
                If gridNo = 2 Then grid.Rows(row).Cells(1).Value = AppState.ItemTypeNames(9)
                If gridNo = 3 Then grid.Rows(row).Cells(1).Value = AppState.DetailTypeNames(4)
                If gridNo = 4 Then grid.Rows(row).Cells(1).Value = AppState.UrlTypeNames(12)
            End If
        End If

        ' These column-wide settings are applied again on every call, once for each row rendered.
        If AppState.DeviceType = 18 Then grid.Columns(valueCol).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        If AppState.DeviceType = 19 Then grid.Columns(valueCol).SortMode = DataGridViewColumnSortMode.NotSortable

        ' A StateIndex outside FormatNames falls back to FormatNames(1).
        If (AppState.PLCAddr(row).StateIndex >= 0) And (AppState.PLCAddr(row).StateIndex <= UBound(AppState.FormatNames)) Then
            grid.Rows(row).Cells(formatCol).Value = AppState.FormatNames(AppState.PLCAddr(row).StateIndex)
        Else : grid.Rows(row).Cells(formatCol).Value = AppState.FormatNames(1)
        End If
        Return res

    End Function

    ''' <summary>
    ''' Copies the SQL settings into the form's controls and always returns 0.
    ''' </summary>
    Private Function LoadSettingsToControls() As Integer

        SqlServerBox.Text = AppState.SqlConfig.Server
        SqlPortBox.Text = AppState.SqlConfig.Port.ToString
        SqlDatabaseBox.Text = AppState.SqlConfig.Database
        SqlUserBox.Text = AppState.SqlConfig.User
        SqlPasswordBox.Text = AppState.SqlConfig.Password
        SqlAutoColumnCheckBox.Checked = AppState.SqlConfig.AutoColumn <> 0
        ' A DbType outside 0 to 3 is reset to 0 in AppState itself before it is used as the
        ' selected index.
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
        ' SelectedIndex is set before Tag, so any selection-changed handler that fires sees the
        ' earlier Tag value.
        SqlStrModeComboBox.Tag = -1

        ' FILL THE SQL DATAGRID
        FillSqlGrid()   ' FILL THE SQL DATAGRID

        Return 0
    End Function

End Class
End Namespace
