' Checks rows of two grids, the main grid from GetMqttGrid and the detail grid CustomGrid, turning
' each into an AppState.GridRecord, and copies the SMB mode settings from the form's controls into
' AppState.SmbConfig. Both row checkers follow the same path: read the type column into a
' Direction/Kind pair, hand shared columns to ValidateAndParseRow, then read the property, local
' address, enable flag and parameter columns, and finish with ParseParameter. On failure they log
' through AddInfor and return a negative code. Both add to the form-level _checkedRowCount for
' every enabled row. ValidateDetailRow reads the SMB mode combo box that ApplyConfiguration sets,
' so the chosen mode changes which detail columns are required. The cell handlers enlarge the font
' of the cell being edited, then normalize the grid and restore the smaller font once the edit
' ends.
Imports Core
Imports Resources

Namespace ParameterManager
    Partial Public Class frmMain
        Inherits Form

        '-------------------------------------------------------------------------------
        ' Purpose: check one row of the main grid and build its record
        ' Return:       0 : ok
        '               <0: loi
        '------------------------------------------------------------------------------
        Private Function ValidateRowInput(ByVal rowIndex As Integer, ByRef record As AppState.GridRecord, _
                    Optional ByVal grid As DataGridView = Nothing, _
                    Optional ByVal i As Integer = 0) As Integer

            ' ret carries ValidateAndParseRow's code, which goes back to the caller unchanged when
            ' it is negative.
            Dim ret As Integer
            ' Every field of mqttRecord is filled in here, and the record reaches the caller's
            ' ByRef argument only after every check has passed.
            Dim mqttRecord As New AppState.GridRecord
            Dim dgv As DataGridView
            ' repair becomes True only when a caller supplies its own grid, and it is then passed
            ' on to ValidateAndParseRow.
            Dim repair As Boolean = False
            Dim paramText As String = UiStrings.EmptyText()

            '--- kiem tra su hien hien cua gridview
            If IsNothing(grid) Then
                '--- chua ton tai gridview
                dgv = New DataGridView
                ' With no grid argument the form's main grid is used, and EndEdit commits any cell
                ' still being edited so the values read below include the user's latest input.
                dgv = GetMqttGrid()
                dgv.EndEdit()
            Else
                '--- co ton tai gridview
                dgv = grid
                ' A supplied grid is read as it is, without EndEdit.
                repair = True
            End If

            '--- dinh dang so menu bat dau = 1
            dgv.Rows(rowIndex).Cells(0).Value = Format(rowIndex + 1, UiStrings.RowNumberFormat())
            ' Each error below logs through AddInfor with code 2 and the row index. The message is
            ' RowPrefix, then the 1-based row number, then a specific suffix.
            If IsNothing(dgv.Rows(rowIndex).Cells(1).Value) Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingTypeSuffix())
                Return -1
            End If

            Dim parts As String()
            ' The trimmed type name in column 1 must exactly match one of the ItemTypeNames
            ' entries, and each match sets a fixed Direction/Kind pair; ItemTypeNames(7), for
            ' example, gives Direction 1 and Kind 1. Any other text returns -1.
            Dim rowType As String = Trim(dgv.Rows(rowIndex).Cells(1).Value.ToString)
            If rowType = AppState.ItemTypeNames(2) Then
                mqttRecord.Direction = 0 : mqttRecord.Kind = 0
            ElseIf rowType = AppState.ItemTypeNames(7) Then
                mqttRecord.Direction = 1 : mqttRecord.Kind = 1
            ElseIf rowType = AppState.ItemTypeNames(5) Then
                mqttRecord.Direction = 1 : mqttRecord.Kind = 2
            ElseIf rowType = AppState.ItemTypeNames(0) Then
                mqttRecord.Direction = 0 : mqttRecord.Kind = 4
            ElseIf rowType = AppState.ItemTypeNames(4) Then
                mqttRecord.Direction = 1 : mqttRecord.Kind = 6
            ElseIf rowType = AppState.ItemTypeNames(8) Then
                mqttRecord.Direction = 0 : mqttRecord.Kind = 8
            ElseIf rowType = AppState.ItemTypeNames(9) Then
                mqttRecord.Direction = 1 : mqttRecord.Kind = 9
            ElseIf rowType = AppState.ItemTypeNames(10) Then
                mqttRecord.Direction = 0 : mqttRecord.Kind = 10
            ElseIf rowType = AppState.ItemTypeNames(3) Then
                mqttRecord.Direction = 0 : mqttRecord.Kind = 11
            ElseIf rowType = AppState.ItemTypeNames(1) Then
                mqttRecord.Direction = 1 : mqttRecord.Kind = 12
            ElseIf rowType = AppState.ItemTypeNames(6) Then
                mqttRecord.Direction = 1 : mqttRecord.Kind = 13
            Else
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.InvalidTypeSuffix())
                Return -1
            End If

            ' Column 2 is rejected both when null and when blank after trimming, with the same
            ' message and code -1.
            If IsNothing(dgv.Rows(rowIndex).Cells(2).Value) Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingNameSuffix())
                Return -1
            End If

            If Trim(dgv.Rows(rowIndex).Cells(2).Value.ToString) = UiStrings.EmptyText() Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingNameSuffix())
                Return -1
            End If
            ' The trimmed text is written back to the cell, so surrounding spaces disappear from
            ' the grid as well.
            mqttRecord.Src_Addr = Trim(dgv.Rows(rowIndex).Cells(2).Value)
            '--- kiem tra xem co dau cach hay khong
            dgv.Rows(rowIndex).Cells(2).Value = mqttRecord.Src_Addr

            ' The limit is checked after trimming, so 64 characters pass and 65 return -12.
            If Len(mqttRecord.Src_Addr) > 64 Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.NameTooLongSuffix())
                Return -12
            End If

            '--- Dia chi device
            If IsNothing(dgv.Rows(rowIndex).Cells(3).Value) = True Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingAddressSuffix())
                Return -1
            End If

            ' A blank column 3 is filled with DefaultAddressPrefix followed by the 1-based row
            ' number, so row index 2 receives the prefix plus 3. A null cell was already rejected
            ' above and gets no default.
            If Trim(dgv.Rows(rowIndex).Cells(3).Value.ToString) = UiStrings.EmptyText() Then
                dgv.Rows(rowIndex).Cells(3).Value = UiStrings.DefaultAddressPrefix() & (rowIndex + 1).ToString
            End If
            ' The value, including a default just filled in, must pass IsValidIdentifier or the
            ' row returns -5.
            If AppState.IsValidIdentifier(Trim(dgv.Rows(rowIndex).Cells(3).Value.ToString)) = False Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.InvalidAddressSuffix())
                Return -5
            End If
            ' Name keeps the trimmed column 3 text, which is written back to the cell. The same
            ' 64-character limit applies as for column 2.
            mqttRecord.Name = Trim(dgv.Rows(rowIndex).Cells(3).Value)
            dgv.Rows(rowIndex).Cells(3).Value = mqttRecord.Name
            If Len(mqttRecord.Name) > 64 Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.AddressTooLongSuffix())
                Return -12
            End If

            ' The main grid passes 2 and 4 here, while the detail grid passes 3 and 2. AddrType,
            ' tested next, is not set anywhere earlier in this method.
            ret = ValidateAndParseRow(dgv, 2, rowIndex, 4, repair, mqttRecord)
            If ret < 0 Then Return ret

            ' Only AddrType 6 takes StrMode from the combo box's selected position.
            If mqttRecord.AddrType = 6 Then
                mqttRecord.StrMode = CUShort(GetMqttStrModeComboBox().SelectedIndex)
            End If

            ' Column 8 is required (code -4), and its text is turned into Enable by ParseDataType.
            If IsNothing(dgv.Rows(rowIndex).Cells(8).Value) = True Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingPropertySuffix())
                Return -4
            End If

            '--- Kiem tra chuoi dac tinh
            mqttRecord.Enable = AppState.ParseDataType(dgv.Rows(rowIndex).Cells(8).Value.ToString)

            ' A null column 9 becomes empty text so that the Split below always has a string to
            ' work on.
            If IsNothing(dgv.Rows(rowIndex).Cells(9).Value) = True Then
                dgv.Rows(rowIndex).Cells(9).Value = UiStrings.EmptyText()
            End If

            ' When column 9 contains Separator, only the text after the last separator is kept,
            ' and the cell is overwritten with it.
            parts = Split(dgv.Rows(rowIndex).Cells(9).Value.ToString, UiStrings.Separator(), -1, CompareMethod.Binary)
            If UBound(parts, 1) >= 0 Then
                dgv.Rows(rowIndex).Cells(9).Value = parts(UBound(parts, 1))
            End If
            ' Val reads the leading number, or 0 if there is none, and the double Mod folds any
            ' value into 0..255, including negative ones. For example 300 gives 44 and Addr 2092,
            ' while -1 gives (-1 + 256) Mod 256 = 255 and Addr 2303.
            mqttRecord.LocalAddr = CUInt((Val(dgv.Rows(rowIndex).Cells(9).Value) Mod 256 + 256) Mod 256)
            mqttRecord.Addr = mqttRecord.LocalAddr + 2048

            ' The checkbox in column 10 decides Enabled, except that Kind 10 is always enabled.
            ' The result is written back so the cell shows it.
            If CBool(dgv.Rows(rowIndex).Cells(10).Value) Then
                mqttRecord.Enabled = 1
            Else
                mqttRecord.Enabled = 0
            End If
            If mqttRecord.Kind = 10 Then
                mqttRecord.Enabled = 1
            End If
            dgv.Rows(rowIndex).Cells(10).Value = mqttRecord.Enabled
            ' The counter is raised before the expression and parameter checks, so a row that
            ' fails later in this method has still been counted.
            If mqttRecord.Enabled <> 0 Then
                _checkedRowCount += 1
            End If

            ' A null column 11 becomes empty text. Kind 10 rows must hold a non-blank expression
            ' there or they return -11.
            If IsNothing(dgv.Rows(rowIndex).Cells(11).Value) = True Then
                dgv.Rows(rowIndex).Cells(11).Value = UiStrings.EmptyText()
            End If
            If mqttRecord.Kind = 10 And Trim(CStr(dgv.Rows(rowIndex).Cells(11).Value)) = UiStrings.EmptyText() Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingExpressionSuffix())
                Return -11
            End If

            ' Any negative result from ParseParameter is reported to the caller as -12, whatever
            ' its own code was.
            paramText = Trim(dgv.Rows(rowIndex).Cells(11).Value.ToString)
            If ParseParameter(rowIndex, paramText, mqttRecord) < 0 Then
                Return -12
            End If
            ' record is assigned only on success, so on any error return the caller's record is left
            ' untouched.
            record = mqttRecord
            Return 0
        End Function

        '-------------------------------------------------------------------------------
        ' Purpose: check data grid cell
        '------------------------------------------------------------------------------
        Private Sub HandleGridCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

            ' The handler acts only when the current cell is in column 6, and it checks the text
            ' two columns to its left, in column 4.
            Dim dgv As DataGridView = GetMqttGrid()

            ' It uses CurrentCell rather than the event arguments, and it stops when the grid has
            ' no rows or there is no valid current position.
            If dgv.Rows.Count < 1 Then Exit Sub
            Dim i, row As Integer
            row = dgv.CurrentCell.RowIndex
            i = dgv.CurrentCell.ColumnIndex
            If row < 0 Or i < 0 Then Exit Sub

            If (i <> 6) Then Exit Sub
            If IsNothing(dgv.Rows(row).Cells(i - 2).Value) Then Exit Sub
            Dim cellText As String = dgv.Rows(row).Cells(i - 2).Value.ToString

            ' The dialog is modal and appears only in DeviceType 12 when either marker occurs in that
            ' text.
            If AppState.DeviceType = 12 And _
                ((InStr(cellText, UiStrings.EditorKeyA()) > 0) Or (InStr(cellText, UiStrings.EditorKeyB()) > 0)) Then
                My.Forms.frmCellEditor.ShowDialog()
            End If

            dgv = Nothing
        End Sub

        '-------------------------------------------------------------------------------
        ' Purpose: Begin edit
        '------------------------------------------------------------------------------
        Private Sub SetGridCellFontLarge(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)

            ' At the start of an edit, the current cell of the main grid gets GridFontName at size
            ' 10. RefreshGridAfterEdit sets it back to size 9 when the edit ends.
            If GetMqttGrid().Rows.Count < 1 Then Exit Sub
            Dim i As Integer, row As Integer
            row = GetMqttGrid().CurrentCell.RowIndex
            i = GetMqttGrid().CurrentCell.ColumnIndex
            If row < 0 Or i < 0 Then Exit Sub

            GetMqttGrid().Rows(row).Cells(i).Style.Font = New Font(UiStrings.GridFontName(), 10)
        End Sub

        '-------------------------------------------------------------------------------
        ' Purpose: Gan gia tri khi thay doi gia tri
        '------------------------------------------------------------------------------
        Private Sub RefreshGridAfterEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

            If GetMqttGrid().Rows.Count < 1 Then Exit Sub
            Dim i, row As Integer
            Dim dgv As DataGridView = GetMqttGrid()
            ' After each edit the main grid is normalized with 4 (the detail grid uses 2) and
            ' stored through SetMqttGrid before the font is reset.
            NormalizeRowCells(dgv, 4)
            SetMqttGrid(dgv)

            row = GetMqttGrid().CurrentCell.RowIndex
            i = GetMqttGrid().CurrentCell.ColumnIndex
            If row < 0 Or i < 0 Then Exit Sub

            GetMqttGrid().Rows(row).Cells(i).Style.Font = New Font(UiStrings.GridFontName(), 9)
        End Sub

        '-------------------------------------------------------------------------------
        ' Purpose: Thay doi gia tri default
        ' Return:       0 : ok
        '               <0: loi
        '------------------------------------------------------------------------------
        Private Function ApplyConfiguration() As Integer

            ' With nothing selected the mode falls back to position 4, which is then written back
            ' to the combo box.
            If GetSmbModeComboBox().SelectedIndex < 0 Then
                GetSmbModeComboBox().SelectedIndex = 4
            End If

            ' Positions map to ModeCode as 0→2, 1→5, 2→7, 3→8 and 4→9. Positions 0–2 fill a blank
            ' default value with a mode-specific text. Position 0 keeps a unit the user typed,
            ' while every other position forces FixedUnitText, and positions 3 and 4 also clear
            ' the default value.
            Select Case GetSmbModeComboBox().SelectedIndex
                Case 0
                    AppState.SmbConfig.ModeCode = 2
                    '--- Default
                    If Trim(GetDefaultValueBox().Text) = UiStrings.EmptyText() Then GetDefaultValueBox().Text = UiStrings.DefaultValueText1()
                    If Trim(GetUnitTextBox().Text) = UiStrings.EmptyText() Then GetUnitTextBox().Text = UiStrings.DefaultUnitText()
                Case 1
                    AppState.SmbConfig.ModeCode = 5
                    '--- Default
                    If Trim(GetDefaultValueBox().Text) = UiStrings.EmptyText() Then GetDefaultValueBox().Text = UiStrings.DefaultValueText2()
                    GetUnitTextBox().Text = UiStrings.FixedUnitText()
                Case 2
                    AppState.SmbConfig.ModeCode = 7
                    '--- Default
                    If Trim(GetDefaultValueBox().Text) = UiStrings.EmptyText() Then GetDefaultValueBox().Text = UiStrings.DefaultValueText3()
                    GetUnitTextBox().Text = UiStrings.FixedUnitText()
                Case 3
                    AppState.SmbConfig.ModeCode = 8
                    GetDefaultValueBox().Text = UiStrings.EmptyText()
                    GetUnitTextBox().Text = UiStrings.FixedUnitText()
                Case 4
                    AppState.SmbConfig.ModeCode = 9
                    GetDefaultValueBox().Text = UiStrings.EmptyText()
                    GetUnitTextBox().Text = UiStrings.FixedUnitText()
            End Select

            Dim listText As String
            ' The list text is used only by mode positions 0–2; a blank box gets DefaultListText,
            ' and positions 3 and 4 store empty text instead.
            If GetSmbModeComboBox().SelectedIndex < 3 Then
                If Trim(GetListTextBox().Text) = UiStrings.EmptyText() Then GetListTextBox().Text = UiStrings.DefaultListText()

                listText = Trim(GetListTextBox().Text)
                ' All alternative separators become Separator before splitting, so the
                ' four-part count holds whichever separator the user typed.
                listText = Replace(listText, UiStrings.AltSeparator1(), UiStrings.Separator())
                listText = Replace(listText, UiStrings.AltSeparator2(), UiStrings.Separator())
                listText = Replace(listText, UiStrings.AltSeparator3(), UiStrings.Separator())
                GetListTextBox().Text = listText

                ' listParts is split from the normalized text, so it counts parts the same way
                ' whichever separator was typed.
                Dim listParts() As String = Split(listText, UiStrings.Separator(), -1, CompareMethod.Binary)
                ' The shape and conflict checks run only when IsServerList accepts listText. Otherwise listText
                ' is stored as it is.
                If AppState.IsServerList(listText) Then
                    ' The text must contain a separator and be at least 7 characters long, and it
                    ' must split into exactly four parts (UBound 3). Three parts, for example,
                    ' return -17.
                    If InStr(listText, UiStrings.Separator(), CompareMethod.Binary) <= 0 Or _
                        Len(listText) < 7 Then
                        AddInfor(2, 0, UiStrings.InvalidListMessage())
                        Return -17
                    End If
                    If UBound(listParts, 1) <> 3 Then
                        AddInfor(2, 0, UiStrings.InvalidListMessage())
                        Return -17
                    End If
                    ' The list may never equal entry 2 or entry 4 of Catalog group 0. For groups 1
                    ' and 2 the same comparison counts only when that group's entry 0 has a
                    ' positive Val.
                    If listText = Catalog.Groups(0).Entries(2).Value.ToString Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage1())
                        Return -17
                    End If
                    If listText = Catalog.Groups(0).Entries(4).Value.ToString Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage2())
                        Return -17
                    End If
                    If listText = Catalog.Groups(1).Entries(2).Value.ToString And Val(Catalog.Groups(1).Entries(0).Value) > 0 Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage3())
                        Return -17
                    End If
                    If listText = Catalog.Groups(1).Entries(4).Value.ToString And Val(Catalog.Groups(1).Entries(0).Value) > 0 Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage4())
                        Return -17
                    End If
                    If listText = Catalog.Groups(2).Entries(2).Value.ToString And Val(Catalog.Groups(2).Entries(0).Value) > 0 Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage5())
                        Return -17
                    End If
                    If listText = Catalog.Groups(2).Entries(4).Value.ToString And Val(Catalog.Groups(2).Entries(0).Value) > 0 Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage6())
                        Return -17
                    End If
                End If
            Else
                listText = UiStrings.EmptyText()
            End If

            ' The SmbConfig fields are written only after every list check has passed, and the box
            ' is set again so that modes 3 and 4 show it cleared.
            AppState.SmbConfig.ListText = listText
            GetListTextBox().Text = listText
            ' A blank or non-numeric default value or period is read by Val as 0.
            AppState.SmbConfig.DefaultValue = CUInt(Val(GetDefaultValueBox().Text))
            AppState.SmbConfig.UnitText = Trim(GetUnitTextBox().Text)
            AppState.SmbConfig.Period = CInt(Val(GetSmbPeriodBox().Text))
            AppState.SmbConfig.SendExWord = 0
            ' Each of the four checkbox flags is reset to 0 first and becomes 1 only when its box
            ' is checked.
            If GetSendExWordCheckBox().Checked Then
                AppState.SmbConfig.SendExWord = 1
            End If
            AppState.SmbConfig.SendExByte = 0
            If GetSendExByteCheckBox().Checked Then
                AppState.SmbConfig.SendExByte = 1
            End If
            AppState.SmbConfig.ReadExWord = 0
            If GetReadExWordCheckBox().Checked Then
                AppState.SmbConfig.ReadExWord = 1
            End If
            AppState.SmbConfig.ReadExByte = 0
            If GetReadExByteCheckBox().Checked Then
                AppState.SmbConfig.ReadExByte = 1
            End If

            ' SmbShowDB runs last, after every SmbConfig field has been set.
            SmbShowDB()
            Return 0
        End Function

        '-------------------------------------------------------------------------------
        ' Purpose: check one row of the detail grid and build its record
        ' Return:       0 : ok
        '               <0: loi
        '------------------------------------------------------------------------------
        Private Function ValidateDetailRow(ByVal rowIndex As Integer, _
                        ByRef record As AppState.GridRecord, Optional ByVal grid As DataGridView = Nothing, _
                        Optional ByVal i As Integer = 0) As Integer

            ' This mirrors ValidateRowInput but works on CustomGrid, with its own type list and
            ' column rules. The same AddInfor logging and negative return codes apply.
            Dim optionIndex As Integer
            Dim detailRecord As New AppState.GridRecord
            Dim parts As String()
            Dim ret As Integer
            Dim dgv As DataGridView
            Dim repair As Boolean = False
            Dim paramText As String = UiStrings.EmptyText()

            '--- kiem tra su hien hien cua gridview
            If IsNothing(grid) Then
                '--- chua ton tai gridview
                dgv = New DataGridView
                ' With no grid argument CustomGrid is used, and EndEdit commits a pending edit
                ' first; a supplied grid sets repair instead.
                dgv = CustomGrid
                dgv.EndEdit()
            Else
                '--- co ton tai gridview
                dgv = grid
                repair = True
            End If

            '--- dinh dang so menu bat dau = 1
            dgv.Rows(rowIndex).Cells(0).Value = Format(rowIndex + 1, UiStrings.RowNumberFormat())

            If IsNothing(dgv.Rows(rowIndex).Cells(1).Value) Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingTypeSuffix())
                Return -1
            End If

            Dim rowType As String = Trim(dgv.Rows(rowIndex).Cells(1).Value.ToString)

            ' Only the six DetailTypeNames entries are accepted, and they give Kinds 0, 1, 6, 8, 9
            ' and 10, so Kinds 2, 4, 11, 12 and 13 never come out of this grid.
            If rowType = AppState.DetailTypeNames(0) Then
                detailRecord.Direction = 0
                detailRecord.Kind = 0
            ElseIf rowType = AppState.DetailTypeNames(1) Then
                detailRecord.Direction = 1
                detailRecord.Kind = 1
            ElseIf rowType = AppState.DetailTypeNames(2) Then
                detailRecord.Direction = 1
                detailRecord.Kind = 6
            ElseIf rowType = AppState.DetailTypeNames(3) Then
                detailRecord.Direction = 0
                detailRecord.Kind = 8
            ElseIf rowType = AppState.DetailTypeNames(4) Then
                detailRecord.Direction = 1
                detailRecord.Kind = 9
            ElseIf rowType = AppState.DetailTypeNames(5) Then
                detailRecord.Direction = 0
                detailRecord.Kind = 10
            Else
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.InvalidTypeSuffix())
                Return -1
            End If

            ' The detail grid passes 3 and 2 to the shared parser, and any negative code is
            ' returned unchanged.
            ret = ValidateAndParseRow(dgv, 3, rowIndex, 2, repair, detailRecord)
            If ret < 0 Then Return ret

            ' The option cell in column 6 is required only when the SMB mode is not position 4 and
            ' the Kind is 0 or 1. Otherwise the row returns -4.
            If Not (GetSmbModeComboBox().SelectedIndex = 4) And (detailRecord.Kind = 0 Or detailRecord.Kind = 1) _
                AndAlso IsNothing(dgv.Rows(rowIndex).Cells(6).Value) Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingOptionSuffix())
                Return -4
            End If

            ' In mode position 4, Src_Addr is left empty, a null column 7 gets DefaultDetailText,
            ' and Name is that text with AltSeparator3 replaced by Separator, which is also
            ' written back to the cell.
            If GetSmbModeComboBox().SelectedIndex = 4 Then
                detailRecord.Src_Addr = UiStrings.EmptyText()
                If IsNothing(dgv.Rows(rowIndex).Cells(7).Value) Then
                    dgv.Rows(rowIndex).Cells(7).Value = UiStrings.DefaultDetailText()
                End If
                detailRecord.Name = Replace(dgv.Rows(rowIndex).Cells(7).Value.ToString, UiStrings.AltSeparator3(), UiStrings.Separator())
                dgv.Rows(rowIndex).Cells(7).Value = detailRecord.Name
            Else
                ' Src_Addr takes the position of the first option name that matches the
                ' trimmed cell text.
                For optionIndex = 0 To UBound(AppState.OptionNames, 1)
                    If Trim(CStr(dgv.Rows(rowIndex).Cells(6).Value)) = AppState.OptionNames(optionIndex) Then
                        detailRecord.Src_Addr = optionIndex
                        Exit For
                    End If
                Next
                ' In the other modes column 7 must be non-blank (-3). AltSeparator2 and
                ' AltSeparator1 are replaced in the cell itself, while the AltSeparator3
                ' replacement goes only into Name.
                If IsNothing(dgv.Rows(rowIndex).Cells(7).Value) Then
                    dgv.Rows(rowIndex).Cells(7).Value = UiStrings.EmptyText()
                End If
                If Trim(dgv.Rows(rowIndex).Cells(7).Value.ToString) = UiStrings.EmptyText() Then
                    AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingDetailSuffix())
                    Return -3
                End If
                dgv.Rows(rowIndex).Cells(7).Value = Replace(dgv.Rows(rowIndex).Cells(7).Value.ToString, UiStrings.AltSeparator2(), UiStrings.Separator())
                dgv.Rows(rowIndex).Cells(7).Value = Replace(dgv.Rows(rowIndex).Cells(7).Value.ToString, UiStrings.AltSeparator1(), UiStrings.Separator())
                detailRecord.Name = Replace(dgv.Rows(rowIndex).Cells(7).Value.ToString, UiStrings.AltSeparator3(), UiStrings.Separator())
            End If

            ' Both Src_Addr and Name are limited to 64 characters, and going over either one
            ' returns -3.
            If Len(detailRecord.Src_Addr) > 64 Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.AddressTooLongSuffix())
                Return -3
            End If
            If Len(detailRecord.Name.ToString) > 64 Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.DetailTooLongSuffix())
                Return -3
            End If

            ' From here on, the checks follow the same rules and codes as ValidateRowInput:
            ' property is required, local address folds into 0..255, Kind 10 is always enabled and
            ' needs an expression, and a parameter failure returns -12.
            If IsNothing(dgv.Rows(rowIndex).Cells(8).Value) = True Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingPropertySuffix())
                Return -4
            End If

            '--- Kiem tra chuoi dac tinh
            detailRecord.Enable = AppState.ParseDataType(dgv.Rows(rowIndex).Cells(8).Value.ToString)

            If IsNothing(dgv.Rows(rowIndex).Cells(9).Value) = True Then
                dgv.Rows(rowIndex).Cells(9).Value = UiStrings.EmptyText()
            End If

            parts = Split(dgv.Rows(rowIndex).Cells(9).Value.ToString, UiStrings.Separator(), -1, CompareMethod.Binary)
            If UBound(parts, 1) >= 0 Then
                dgv.Rows(rowIndex).Cells(9).Value = parts(UBound(parts, 1))
            End If
            ' As in the main grid, column 9 values fold into 0..255 and Addr adds 2048, so 256
            ' gives LocalAddr 0 and Addr 2048.
            detailRecord.LocalAddr = CUInt((Val(dgv.Rows(rowIndex).Cells(9).Value) Mod 256 + 256) Mod 256)
            detailRecord.Addr = detailRecord.LocalAddr + 2048

            If CBool(dgv.Rows(rowIndex).Cells(10).Value) Then
                detailRecord.Enabled = 1
            Else
                detailRecord.Enabled = 0
            End If
            If detailRecord.Kind = 10 Then
                detailRecord.Enabled = 1
            End If
            dgv.Rows(rowIndex).Cells(10).Value = detailRecord.Enabled
            If detailRecord.Enabled <> 0 Then
                _checkedRowCount += 1
            End If

            If IsNothing(dgv.Rows(rowIndex).Cells(11).Value) = True Then
                dgv.Rows(rowIndex).Cells(11).Value = UiStrings.EmptyText()
            End If
            If detailRecord.Kind = 10 And Trim(CStr(dgv.Rows(rowIndex).Cells(11).Value)) = UiStrings.EmptyText() Then
                AddInfor(2, rowIndex, UiStrings.RowPrefix() + CStr(rowIndex + 1) + UiStrings.MissingExpressionSuffix())
                Return -11
            End If

            paramText = Trim(dgv.Rows(rowIndex).Cells(11).Value.ToString)
            If ParseParameter(rowIndex, paramText, detailRecord) < 0 Then
                Return -12
            End If
            ' record is assigned only here, so every error return leaves the caller's record
            ' untouched.
            record = detailRecord
            Return 0
        End Function

        '-----------------------------------------------------------------------------
        Private Sub HandleDetailCellClick(ByVal sender As Object, _
                            ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

            ' The dialog opens only for column 4, using the text in column 2, and only under the
            ' same DeviceType 12 and marker rule as the main grid.
            Dim dgv As DataGridView = CustomGrid

            If dgv.Rows.Count < 1 Then Exit Sub
            Dim k As Integer, row As Integer

            row = dgv.CurrentCell.RowIndex
            k = dgv.CurrentCell.ColumnIndex

            If row < 0 Or k < 0 Then Exit Sub
            If k <> 4 Then Exit Sub

            If IsNothing(dgv.Rows(row).Cells(k - 2).Value) Then Exit Sub

            Dim cellText As String = dgv.Rows(row).Cells(k - 2).Value.ToString
            If AppState.DeviceType = 12 And _
               (InStr(cellText, UiStrings.EditorKeyA()) > 0 Or InStr(cellText, UiStrings.EditorKeyB()) > 0) Then
                My.Forms.frmCellEditor.ShowDialog()
            End If

            dgv = Nothing
        End Sub

        '-----------------------------------------------------------------------------
        ' Purpose: Begin edit
        '------------------------------------------------------------------------------
        Private Sub SetDetailCellFontLarge(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)

            ' At the start of an edit, the current CustomGrid cell is enlarged to size 10, and
            ' RefreshDetailAfterEdit restores size 9.
            If CustomGrid.Rows.Count < 1 Then Exit Sub
            Dim i As Integer, row As Integer
            row = CustomGrid.CurrentCell.RowIndex
            i = CustomGrid.CurrentCell.ColumnIndex
            If row < 0 Or i < 0 Then Exit Sub

            CustomGrid.Rows(row).Cells(i).Style.Font = New Font(UiStrings.GridFontName(), 10)
        End Sub

        '-------------------------------------------------------------------------------
        ' Purpose: Gan gia tri khi thay doi gia tri
        '------------------------------------------------------------------------------
        Private Sub RefreshDetailAfterEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

            If CustomGrid.Rows.Count < 1 Then Exit Sub
            Dim i, row As Integer
            Dim dgv As DataGridView = CustomGrid
            ' CustomGrid is normalized with 2 and stored through SetDetailGrid before the current
            ' cell's font is reset.
            NormalizeRowCells(dgv, 2)
            SetDetailGrid(dgv)

            row = CustomGrid.CurrentCell.RowIndex
            i = CustomGrid.CurrentCell.ColumnIndex
            If row < 0 Or i < 0 Then Exit Sub

            CustomGrid.Rows(row).Cells(i).Style.Font = New Font(UiStrings.GridFontName(), 9)
        End Sub

    End Class
End Namespace
