' Handles clicks and row validation for the form's grids. The two click handlers collapse or
' expand groups of rows in two tree-style grids: they swap the header image, then hide the rows
' that follow or pass the header index to RefreshRowGroup or ApplyRowVisibility.
' ValidateRowToRecord turns one dtgsvparam row into a ParamRow, and ValidateAndParseRow turns a
' row of any grid passed to it into a GridRecord. NormalizeRowCells adjusts the neighbouring cells
' of the row being edited. Both validators write defaults and normalized text back into the grid
' as they go and report problems through AddInfor: level 2 for a rejected row, level 1 for a
' repair.
Option Explicit On
Imports System.Drawing.Printing
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Clicking the first column of a group header row toggles that group. The minus image marks an
    ''' expanded group and the right-arrow image a collapsed one. Rows whose name cell equals
    ''' GroupStates(0) are never toggled.
    ''' </summary>
    Private Sub OnPrimaryGridCellClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim index As Integer
        Dim i As Integer

        ' InfoGrid's selection is cleared on every click, including clicks outside column 0 and
        ' clicks that toggle nothing.
        Me.InfoGrid.ClearSelection()

        If eventArgs.ColumnIndex = 0 Then
            index = eventArgs.RowIndex
            ' A click on the column header row gives RowIndex -1, so this test skips it.
            If index >= 0 And index < Me.dtgparmodel.Rows.Count Then
                If Not (Trim(dtgparmodel.Rows(index).Cells(2).Value.ToString) = Catalog.GroupStates(0)) Then

                    ' Matching goes by the image object held in the cell. A cell holding neither
                    ' tree image leaves the row unchanged.
                    If Object.Equals(dtgparmodel.Rows(index).Cells(0).Value, Me.imgTreeMinus.Image) Then
                        dtgparmodel.Rows(index).Cells(0).Value = Me.imgTreeRight.Image

                        ' A header and its members take OT_POSITION_NO_PARAMS rows, so the loop
                        ' hides the rows after the header. For example, with a value of 4 and the
                        ' header at row 8, rows 9, 10 and 11 are hidden.
                        For i = (index + 1) To (index + Catalog.OT_POSITION_NO_PARAMS - 1)
                            dtgparmodel.Rows(i).Visible = False
                        Next
                    Else
                        If Object.Equals(dtgparmodel.Rows(index).Cells(0).Value, Me.imgTreeRight.Image) Then

                            dtgparmodel.Rows(index).Cells(0).Value = Me.imgTreeMinus.Image

                            ' Expanding does not unhide rows here. The header index goes to
                            ' RefreshRowGroup, which decides what to show.
                            RefreshRowGroup(index)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like OnPrimaryGridCellClick, but for dtgpartamodel. ExtendModes(0) is the exempt name,
    ''' FormTemplates.RowCount is the group size and ApplyRowVisibility expands. With RowCount 5 and
    ''' a header at row 10, collapsing hides rows 11 to 14.
    ''' </summary>
    Private Sub OnSecondaryGridCellClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim index As Integer
        Dim i As Integer

        Me.InfoGrid.ClearSelection()

        If eventArgs.ColumnIndex = 0 Then
            index = eventArgs.RowIndex
            If index >= 0 And index < Me.dtgpartamodel.Rows.Count Then
                If Not (Trim(dtgpartamodel.Rows(index).Cells(2).Value.ToString) = TextHelper.ExtendModes(0)) Then

                    If Object.Equals(dtgpartamodel.Rows(index).Cells(0).Value, Me.imgTreeMinus.Image) Then
                        dtgpartamodel.Rows(index).Cells(0).Value = Me.imgTreeRight.Image

                        For i = (index + 1) To (index + FormTemplates.RowCount - 1)
                            dtgpartamodel.Rows(i).Visible = False
                        Next
                    Else
                        If Object.Equals(dtgpartamodel.Rows(index).Cells(0).Value, Me.imgTreeRight.Image) Then

                            dtgpartamodel.Rows(index).Cells(0).Value = Me.imgTreeMinus.Image

                            ApplyRowVisibility(index)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 and assigns p only when every check passes. Each failure logs a level-2 message
    ''' and returns its own code, leaving p untouched: -1 no type, -2 unknown type, -3 bad flags, -4
    ''' no frame, -5 unknown frame, -6 value out of range. The row may still have had defaults
    ''' written into its cells.
    ''' </summary>
    Private Function ValidateRowToRecord(ByVal rowIdx As Integer, ByRef p As AppState.ParamRow) As Integer
        Dim flagsValue As Integer
        Dim parsedRow As AppState.ParamRow
        Dim flagsText As String
        Dim i As Integer

        ' Resetting the record makes every field start at zero, so fields that are never assigned
        ' stay zero.
        parsedRow = Nothing
        flagsText = UiStrings.EmptyText()

        ' Committing the pending edit first means the cells read below include text the user is
        ' still typing.
        Me.dtgsvparam.EndEdit()

        'Must contain Pos No
        If IsNothing(Me.dtgsvparam.Rows(rowIdx).Cells(1).Value) Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.PosNoMissing())
            ValidateRowToRecord = -1
            Exit Function
        End If

        'Pos No must be one of values from list
        parsedRow.TypeIndex = -1
        ' The type text must equal a TypeNames entry exactly, without trimming. The
        ' matching index becomes TypeIndex.
        For i = 0 To UBound(AppState.TypeNames)
            If Me.dtgsvparam.Rows(rowIdx).Cells(1).Value.ToString = AppState.TypeNames(i) Then
                parsedRow.TypeIndex = i
                Exit For
            End If
        Next
        If parsedRow.TypeIndex < 0 Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.PosNoNotValid())
            ValidateRowToRecord = -2
            Exit Function
        End If

        'Must contain Flags
        If IsNothing(Me.dtgsvparam.Rows(rowIdx).Cells(3).Value) Then
            If rowIdx <= 0 Then 'First row set default value
                Me.dtgsvparam.Rows(rowIdx).Cells(3).Value = UiStrings.DefaultFlags()
            Else
                ' Each later row with blank flags gets 100 more than the row above. If the
                ' previous row holds 1200, this one gets 1300.
                Me.dtgsvparam.Rows(rowIdx).Cells(3).Value = (Val(dtgsvparam.Rows(rowIdx - 1).Cells(3).Value) + 100)
            End If
        End If
        ' Val reads only a leading number and gives 0 when there is none, so the range test below
        ' sees 0 for pure text.
        flagsValue = Val(Me.dtgsvparam.Rows(rowIdx).Cells(3).Value)
        flagsText = Trim(Me.dtgsvparam.Rows(rowIdx).Cells(3).Value.ToString)
        ' Under project 16 flags are free text that must be non-empty, and a leading number in it
        ' must lie from 0 to 65535. Other projects need a number from 1 to 65535. Either fits the
        ' UShort below.
        If (AppState.DeviceType = 16 And (flagsText = UiStrings.EmptyText() Or flagsValue < 0 Or flagsValue > 65535)) Or (Not AppState.DeviceType = 16 And (flagsValue < 1 Or flagsValue > 65535)) Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.FlagsNotValid())
            ValidateRowToRecord = -3
            Exit Function
        End If
        ' Address comes from Val of the flags cell, not the trimmed text. Under project 16 a text
        ' flag such as "7x" stores 7. CType rounds a fraction, so 7.6 stores 8.
        parsedRow.Address = CType(Val(dtgsvparam.Rows(rowIdx).Cells(3).Value), UShort)

        'Must contain x value or rx value
        If IsNothing(Me.dtgsvparam.Rows(rowIdx).Cells(4).Value) Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.FrameMissing())
            ValidateRowToRecord = -4
            Exit Function
        End If

        ' -1 means no match. The lookup that follows compares the untrimmed cell text.
        parsedRow.ModeIndex = -1
        ' ProtocolMode 0 looks the frame up in BasicModes, any other mode in ExtendedModes.
        ' ModeIndex is the index in whichever list was searched.
        If AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 0 Then
            For i = 0 To UBound(AppState.DeviceModes(AppState.DeviceType).BasicModes)
                If Me.dtgsvparam.Rows(rowIdx).Cells(4).Value.ToString = AppState.DeviceModes(AppState.DeviceType).BasicModes(i) Then
                    parsedRow.ModeIndex = i
                    Exit For
                End If
            Next
        Else
            For i = 0 To UBound(AppState.DeviceModes(AppState.DeviceType).ExtendedModes)
                If Me.dtgsvparam.Rows(rowIdx).Cells(4).Value.ToString = AppState.DeviceModes(AppState.DeviceType).ExtendedModes(i) Then
                    parsedRow.ModeIndex = i
                    Exit For
                End If
            Next
        End If
        If parsedRow.ModeIndex < 0 Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.FrameNotValid())
            ValidateRowToRecord = -5
            Exit Function
        End If

        If IsNothing(Me.dtgsvparam.Rows(rowIdx).Cells(5).Value) Then
            ' A blank value cell gets DefaultValue in the grid before the range check reads it.
            Me.dtgsvparam.Rows(rowIdx).Cells(5).Value = UiStrings.DefaultValue()
        End If
        ' The 1 to 65535 range applies only when the trimmed frame text is NumericFrameName. Every
        ' other frame accepts any value.
        If Trim(Me.dtgsvparam.Rows(rowIdx).Cells(4).Value.ToString) = UiStrings.NumericFrameName() AndAlso (Val(Me.dtgsvparam.Rows(rowIdx).Cells(5).Value) < 1 Or Val(Me.dtgsvparam.Rows(rowIdx).Cells(5).Value) > 65535) Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.YValueNotValid())
            ValidateRowToRecord = -6
            Exit Function
        End If
        ' The cell's object is stored as it is, with no conversion to a number or string.
        parsedRow.DataValue = Me.dtgsvparam.Rows(rowIdx).Cells(5).Value

        'Read and check VarState
        If Me.dtgsvparam.Columns(6).Visible Then
            ' A state text matching no FormatNames entry, or an empty cell, gives 2. When
            ' column 7 is visible its number overrides this. With both columns hidden, FormatIndex keeps
            ' the zero of the record reset above.
            parsedRow.FormatIndex = 2
            For i = 0 To UBound(AppState.FormatNames)
                If CStr(Me.dtgsvparam.Rows(rowIdx).Cells(6).Value) = AppState.FormatNames(i) Then
                    parsedRow.FormatIndex = i
                    Exit For
                End If
            Next
        End If

        If Me.dtgsvparam.Columns(7).Visible Then
            ' Val of an empty or non-numeric cell gives 0, so FormatIndex becomes 0 in that case.
            parsedRow.FormatIndex = CInt(Val(Me.dtgsvparam.Rows(rowIdx).Cells(7).Value))
        End If

        p = parsedRow
        ValidateRowToRecord = 0
    End Function

    ''' <summary>
    ''' Works on the row of the current cell. col is the name column, with type at col+1 and value
    ''' at col+2. Nothing happens while the name cell is empty. An edit in the name column refreshes
    ''' the type and value cells. An edit in the value column can rewrite the name from the address
    ''' text.
    ''' </summary>
    Private Sub NormalizeRowCells(ByRef dgv As DataGridView, ByVal col As Integer)
        Dim rowIdx As Integer = dgv.CurrentCell.RowIndex
        Dim colIdx As Integer = dgv.CurrentCell.ColumnIndex
        Dim typeCol As Integer = col + 1
        Dim valueCol As Integer = col + 2
        Dim modeIndex As Integer = -1
        Dim nameText As String
        Dim addrText As String

        If Not IsNothing(dgv.Rows(rowIdx).Cells(col).Value) Then
            nameText = dgv.Rows(rowIdx).Cells(col).Value.ToString

            If colIdx = col Then
                If AppState.DeviceType = 4 Then
                    If InStr(nameText, UiStrings.BitMarker()) <> 0 Then
                        ' Project 4 derives the type cell from the name: 1 when the name contains
                        ' BitMarker, otherwise 0.
                        dgv.Rows(rowIdx).Cells(typeCol).Value = 1
                    Else
                        dgv.Rows(rowIdx).Cells(typeCol).Value = 0
                    End If
                End If

                If IsNothing(dgv.Rows(rowIdx).Cells(valueCol).Value) Then
                    dgv.Rows(rowIdx).Cells(valueCol).Value = UiStrings.EmptyText()
                End If

                ' Project 19 keeps the value in step with the name. A name with either marker
                ' fills an empty value with TextTypeValue, and a name without them clears a value
                ' that still equals TextTypeValue.
                If AppState.DeviceType = 19 Then
                    If InStr(nameText, UiStrings.TextMarkerA()) > 0 Or InStr(nameText, UiStrings.TextMarkerB()) > 0 Then
                        If dgv.Rows(rowIdx).Cells(valueCol).Value.ToString = UiStrings.EmptyText() Then dgv.Rows(rowIdx).Cells(valueCol).Value = UiStrings.TextTypeValue()
                    ElseIf dgv.Rows(rowIdx).Cells(valueCol).Value.ToString = UiStrings.TextTypeValue() Then
                        dgv.Rows(rowIdx).Cells(valueCol).Value = UiStrings.EmptyText()
                    End If
                End If
            End If

            ' Runs only for edits in the value column, when the name contains AddressMarker.
            If colIdx = valueCol AndAlso InStr(nameText, UiStrings.AddressMarker()) > 0 AndAlso Not IsNothing(dgv.Rows(rowIdx).Cells(valueCol).Value) Then
                addrText = dgv.Rows(rowIdx).Cells(valueCol).Value.ToString
                modeIndex = -1
                If AppState.DeviceType = 6 Then
                    ' Project 6 calls ExtractAddressType with False and uses the returned mode
                    ' index as it is.
                    dgv.Rows(rowIdx).Cells(valueCol).Value = AppState.ExtractAddressType(addrText, modeIndex, False)
                Else
                    dgv.Rows(rowIdx).Cells(valueCol).Value = AppState.ExtractAddressType(addrText, modeIndex, True)
                    If modeIndex >= 0 Then
                        ' Other projects shift a found index up by one, so index 2 selects mode
                        ' entry 3. -1 stays -1 and leaves the name alone.
                        modeIndex = modeIndex + 1
                    End If
                End If

                If modeIndex >= 0 Then
                    If AppState.DeviceInfo(AppState.DeviceType).ProtocolMode = 0 Then
                        ' The name becomes an entry from the mode list that matches the project's
                        ' ProtocolMode, as in ValidateRowToRecord.
                        dgv.Rows(rowIdx).Cells(col).Value = AppState.DeviceModes(AppState.DeviceType).BasicModes(modeIndex)
                    Else
                        dgv.Rows(rowIdx).Cells(col).Value = AppState.DeviceModes(AppState.DeviceType).ExtendedModes(modeIndex)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' col is the type column. The address is at col+1, the data at col+2 and the state at col+3.
    ''' gridNo from 1 to 4 chooses the type-name list. rec.Kind and rec.Direction must be set before
    ''' the call. Fields are filled step by step, so an early return leaves rec partly updated.
    ''' Returns 0, -1 for the type, -3 for the address, time or length, and -4 for the state. With
    ''' repair set, an unknown type or state is replaced instead of rejected.
    ''' </summary>
    Private Function ValidateAndParseRow(ByRef dgv As DataGridView, ByVal gridNo As Integer, ByVal rowIdx As Integer, ByVal col As Integer, ByVal repair As Boolean, ByRef rec As AppState.GridRecord) As Integer
        Dim tmpIdx As Integer
        Dim addressText As String
        Dim i As Integer
        Dim valueCol As Integer = col + 1
        Dim dataCol As Integer = col + 2

        ' Kind 10 always gets FixedTypeName written over whatever type was entered.
        If rec.Kind = 10 Then
            dgv.Rows(rowIdx).Cells(col).Value = UiStrings.FixedTypeName()
        End If

        'Must contain type
        If IsNothing(dgv.Rows(rowIdx).Cells(col).Value) Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.TypeMissing())
            ValidateAndParseRow = -1
            Exit Function
        End If

        ' A negative index from FindComboIndex counts as no match. With repair set, the row goes
        ' on as type 101 and gets a level-1 message.
        tmpIdx = FindComboIndex(dgv.Rows(rowIdx).Cells(col).Value.ToString)
        If tmpIdx < 0 Then
            If Not repair Then
                AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.TypeNotValid())
                ValidateAndParseRow = -1
                Exit Function
            End If
            AddInfor(1, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.TypeReplaced())
            tmpIdx = 101
        End If
        ' CByte throws OverflowException for any index above 255.
        rec.AddrType = CByte(tmpIdx)

        ' Types 103, 104 and 106 write a fixed entry of the grid's own list into column 1. The
        ' column number is fixed rather than taken from col.
        If rec.AddrType = 103 Or rec.AddrType = 104 Or rec.AddrType = 106 Then
            If gridNo = 1 Then
                dgv.Rows(rowIdx).Cells(1).Value = AppState.RowTypes(8)
            ElseIf gridNo = 2 Then
                dgv.Rows(rowIdx).Cells(1).Value = AppState.ItemTypeNames(9)
            ElseIf gridNo = 3 Then
                dgv.Rows(rowIdx).Cells(1).Value = AppState.DetailTypeNames(4)
            ElseIf gridNo = 4 Then
                dgv.Rows(rowIdx).Cells(1).Value = AppState.UrlTypeNames(12)
            End If
        End If

        'Address value
        If Not dgv.Columns(valueCol).Visible And Not AppState.DeviceType = 12 Then
            dgv.Rows(rowIdx).Cells(valueCol).Value = UiStrings.EmptyText()
        End If
        If IsNothing(dgv.Rows(rowIdx).Cells(valueCol).Value) Then
            dgv.Rows(rowIdx).Cells(valueCol).Value = UiStrings.EmptyText()
        End If
        addressText = dgv.Rows(rowIdx).Cells(valueCol).Value.ToString.Trim
        addressText = Replace(addressText, UiStrings.StripCharA(), UiStrings.ReplaceText())
        addressText = Replace(addressText, UiStrings.StripCharB(), UiStrings.ReplaceText())

        ' Empty addresses get a default that depends on the project. Projects 4, 5, 7 and 15 get
        ' DefaultFlags. Project 12 requires an address for type 6 and forces DefaultValue for
        ' other types. Project 18 forces DefaultValue for nonzero types and raises a type-0
        ' address of 0 or less to MinimumValue. Any other project gets DefaultValue.
        If AppState.DeviceType = 4 Or AppState.DeviceType = 5 Or AppState.DeviceType = 7 Or AppState.DeviceType = 15 Then
            If addressText = UiStrings.EmptyText() Then
                addressText = UiStrings.DefaultFlags()
            End If
        ElseIf AppState.DeviceType = 12 Then
            If addressText = UiStrings.EmptyText() And rec.AddrType = 6 Then
                AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.AddressMissing())
                ValidateAndParseRow = -3
                Exit Function
            End If
            If rec.AddrType <> 6 Then
                addressText = UiStrings.DefaultValue()
            End If
        ElseIf AppState.DeviceType = 18 Then
            If rec.AddrType <> 0 Then
                addressText = UiStrings.DefaultValue()
            ElseIf Val(addressText) <= 0 Then
                addressText = UiStrings.MinimumValue()
            End If
        ElseIf addressText = UiStrings.EmptyText() Then
            addressText = UiStrings.DefaultValue()
        End If

        ' AddrValue holds an Integer when the text is numeric and a String otherwise, so code
        ' reading it must handle both.
        If AppState.IsNumericValue(addressText, False, False) Then
            rec.AddrValue = CInt(Val(addressText))
        Else
            rec.AddrValue = addressText
        End If
        dgv.Rows(rowIdx).Cells(valueCol).Value = addressText

        'Data value
        If IsNothing(dgv.Rows(rowIdx).Cells(dataCol).Value) OrElse Trim(dgv.Rows(rowIdx).Cells(dataCol).Value.ToString) = UiStrings.EmptyText() Then
            dgv.Rows(rowIdx).Cells(dataCol).Value = UiStrings.DefaultValue()
        End If

        ' tmpIdx is reused here as a flag: a result of 0 or less resets the data cell to
        ' DefaultValue. For type 101 in grid 1, a data value of 500 is reset and 70000 is kept.
        tmpIdx = 1
        If rec.AddrType = 101 And Not gridNo = 3 And Val(dgv.Rows(rowIdx).Cells(dataCol).Value) < 64000 Then
            tmpIdx = 0
        End If
        If rec.AddrType = 101 And gridNo = 3 And (AppState.DeviceConfig.Protocol = 1 Or AppState.DeviceConfig.Protocol = 3 Or AppState.DeviceConfig.Protocol = 9) Then
            tmpIdx = -1
        End If
        If rec.AddrType = 103 Or rec.AddrType = 104 Or rec.AddrType = 106 Then
            tmpIdx = -2
        End If
        If tmpIdx <= 0 Then
            dgv.Rows(rowIdx).Cells(dataCol).Value = UiStrings.DefaultValue()
        End If

        'Must contain state
        If IsNothing(dgv.Rows(rowIdx).Cells(dataCol + 1).Value) Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.StateMissing())
            ValidateAndParseRow = -4
            Exit Function
        End If

        ' 9 marks no match in FormatNames.
        rec.StateIndex = 9
        For i = 0 To UBound(AppState.FormatNames)
            If Trim(dgv.Rows(rowIdx).Cells(dataCol + 1).Value.ToString) = AppState.FormatNames(i) Then
                rec.StateIndex = CByte(i)
                Exit For
            End If
        Next
        ' With repair set, an unknown state becomes index 1 and no message is logged.
        If rec.StateIndex = 9 Then
            If Not repair Then
                AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.StateNotValid())
                ValidateAndParseRow = -4
                Exit Function
            End If
            rec.StateIndex = 1
        End If

        tmpIdx = 0
        ' State 0 with a nonzero Direction is accepted only for the combinations listed. Any
        ' non-negative tmpIdx means accepted, and the values are only markers. Project 17 shares
        ' 16's rule.
        If rec.StateIndex = 0 And rec.Direction > 0 Then
            tmpIdx = -1
            If rec.AddrType = 101 Then tmpIdx = 101
            If AppState.DeviceType = 2 And (rec.AddrType <= 3 Or rec.AddrType = 6) Then tmpIdx = 2
            If AppState.DeviceType = 3 And AppState.DeviceInfo(AppState.DeviceType).ProtocolMode > 0 Then tmpIdx = 3
            If AppState.DeviceType = 4 And rec.AddrType <= 3 Then tmpIdx = 4
            If AppState.DeviceType = 5 And rec.AddrType <= 3 Then tmpIdx = 5
            If AppState.DeviceType = 6 And rec.AddrType = 0 Then tmpIdx = 6
            If AppState.DeviceType = 7 And rec.AddrType <= 3 Then tmpIdx = 7
            If AppState.DeviceType = 12 Then tmpIdx = 12
            If AppState.DeviceType = 14 Then tmpIdx = 14
            If AppState.DeviceType = 16 Then tmpIdx = 16
            If AppState.DeviceType = 17 Then tmpIdx = 16
            If AppState.DeviceType = 18 Then tmpIdx = 18
        End If
        If tmpIdx < 0 Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.StateNotAllowed())
            ValidateAndParseRow = -4
            Exit Function
        End If

        If rec.Kind = 10 Then
            ' Kind 10 is forced to state 2 only after the checks above, so they ran against the
            ' state typed into the cell.
            rec.StateIndex = 2
        End If

        ' Types below 101 are parsed with ParseAddressValue and written back through
        ' FormatAddressValue, so the cell shows the normalized form. Project 12 type 6 parses the
        ' address column. Every other case parses the data column.
        If rec.AddrType < 101 Then
            If AppState.DeviceType = 12 And rec.AddrType = 6 Then
                AppState.ParseAddressValue(AppState.DeviceType, rec.AddrType, Trim(dgv.Rows(rowIdx).Cells(valueCol).Value.ToString), rec.AddrValue, rec.BitIndex, rec.StateIndex)
                dgv.Rows(rowIdx).Cells(valueCol).Value = AppState.FormatAddressValue(AppState.DeviceType, rec.AddrType, rec.AddrValue, rec.BitIndex, rec.StateIndex).Trim
                rec.DataValue = Replace(dgv.Rows(rowIdx).Cells(dataCol).Value.ToString.Trim, UiStrings.StripCharA(), UiStrings.ReplaceText())
                dgv.Rows(rowIdx).Cells(dataCol).Value = rec.DataValue.ToString
            Else
                AppState.ParseAddressValue(AppState.DeviceType, rec.AddrType, Trim(dgv.Rows(rowIdx).Cells(dataCol).Value.ToString), rec.DataValue, rec.BitIndex, rec.StateIndex)
                dgv.Rows(rowIdx).Cells(dataCol).Value = AppState.FormatAddressValue(AppState.DeviceType, rec.AddrType, rec.DataValue, rec.BitIndex, rec.StateIndex).Trim
            End If

            ' BitIndex is kept only for state 0 and is zeroed for every other state.
            If rec.StateIndex <> 0 Then
                rec.BitIndex = 0
            End If

            ' Under project 2 with a nonzero ProtocolMode, type 0 data ending in a bracketed part
            ' is split. For an 8-character value with OpenBracket at position 5, AddrValue takes
            ' characters 6 and 7 and DataValue keeps characters 1 to 4. Empty brackets leave both
            ' unchanged.
            If AppState.DeviceType = 2 And AppState.DeviceInfo(AppState.DeviceType).ProtocolMode <> 0 And rec.AddrType = 0 Then
                tmpIdx = InStr(CStr(rec.DataValue), UiStrings.OpenBracket())
                If tmpIdx > 0 And Mid(CStr(rec.DataValue), Len(rec.DataValue), 1) = UiStrings.CloseBracket() Then
                    addressText = Mid(CStr(rec.DataValue), tmpIdx + 1, Len(rec.DataValue) - tmpIdx - 1)
                    If addressText <> UiStrings.EmptyText() Then
                        rec.AddrValue = addressText
                        rec.DataValue = Mid(CStr(rec.DataValue), 1, tmpIdx - 1)
                    End If
                End If
            End If

            ' For project 19 type 5, the data text must parse as a time. A negative result rejects
            ' the row, and the parsed value itself is not stored.
            If AppState.DeviceType = 19 And rec.AddrType = 5 Then
                tmpIdx = ValueConverter.ParseTimeText(dgv.Rows(rowIdx).Cells(dataCol).Value.ToString)
                If tmpIdx < 0 Then
                    AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.TimeNotValid())
                    ValidateAndParseRow = -3
                    Exit Function
                End If
            End If
        Else
            ' Type 101 keeps the raw cell object with BitIndex 0. Other types from 101 up store
            ' the trimmed text, and types 103, 104 and 106 store 0 instead. Type 104 gets state 2,
            ' and all others get 6, replacing the state read from the cell.
            If rec.AddrType = 101 Then
                rec.DataValue = dgv.Rows(rowIdx).Cells(dataCol).Value
                rec.BitIndex = 0
            Else
                rec.DataValue = Trim(dgv.Rows(rowIdx).Cells(dataCol).Value.ToString)
                If rec.AddrType = 103 Or rec.AddrType = 104 Or rec.AddrType = 106 Then
                    rec.DataValue = 0
                End If
                If rec.AddrType = 104 Then
                    rec.StateIndex = 2
                Else
                    rec.StateIndex = 6
                End If
            End If
            dgv.Rows(rowIdx).Cells(dataCol).Value = rec.DataValue.ToString
        End If

        ' The limit counts characters in the string form of DataValue. A rejection here returns -3
        ' with rec already filled and the grid already rewritten.
        If Len(rec.DataValue.ToString) > 64 Then
            AddInfor(2, rowIdx, UiStrings.RowPrefix() & CStr(rowIdx + 1) & UiStrings.ValueTooLong())
            ValidateAndParseRow = -3
        Else
            ValidateAndParseRow = 0
        End If
    End Function


End Class
End Namespace
