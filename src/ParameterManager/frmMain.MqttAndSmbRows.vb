Imports Core
Imports Resources

Namespace ParameterManager
    Partial Public Class frmMain
        Inherits Form

        '-------------------------------------------------------------------------------
        '--- Function ValidateRowInput
        ' Purpose: check one row of the main grid and build its record
        ' Return:       0 : ok
        '               <0: loi
        '------------------------------------------------------------------------------
        Private Function ValidateRowInput(ByVal ir As Integer, ByRef pA As AppState.GridRecord, _
                    Optional ByVal DataGridel As DataGridView = Nothing, _
                    Optional ByVal i As Integer = 0) As Integer

            Dim ret As Integer
            Dim tb As New AppState.GridRecord
            Dim tab As DataGridView
            Dim bAddNew As Boolean = False
            Dim st As String = UiStrings.EmptyText()

            '--- kiem tra su hien hien cua gridview
            If IsNothing(DataGridel) Then
                '--- chua ton tai gridview
                tab = New DataGridView
                tab = GetMqttGrid()
                ' EndEdit commits the cell being edited, so the values read below include the
                ' user's last keystrokes.
                tab.EndEdit()
            Else
                '--- co ton tai gridview
                tab = DataGridel
                ' A grid passed in by the caller is used as it is, with no EndEdit, and it marks
                ' the row as newly added for ValidateAndParseRow.
                bAddNew = True
            End If

            '--- dinh dang so menu bat dau = 1
            tab.Rows(ir).Cells(0).Value = Format(ir + 1, UiStrings.RowNumberFormat())
            If IsNothing(tab.Rows(ir).Cells(1).Value) Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingTypeSuffix())
                Return -1
            End If

            Dim ks As String()
            Dim st0 As String = Trim(tab.Rows(ir).Cells(1).Value.ToString)
            ' Type names map to TypeCode through a fixed table whose order differs from the name
            ' index, so ItemTypeNames(2) gives TypeCode 0 and ItemTypeNames(0) gives TypeCode 4. A
            ' name is matched only after trimming, and any other name is rejected.
            If st0 = AppState.ItemTypeNames(2) Then
                tb.Direction = 0 : tb.Kind = 0
            ElseIf st0 = AppState.ItemTypeNames(7) Then
                tb.Direction = 1 : tb.Kind = 1
            ElseIf st0 = AppState.ItemTypeNames(5) Then
                tb.Direction = 1 : tb.Kind = 2
            ElseIf st0 = AppState.ItemTypeNames(0) Then
                tb.Direction = 0 : tb.Kind = 4
            ElseIf st0 = AppState.ItemTypeNames(4) Then
                tb.Direction = 1 : tb.Kind = 6
            ElseIf st0 = AppState.ItemTypeNames(8) Then
                tb.Direction = 0 : tb.Kind = 8
            ElseIf st0 = AppState.ItemTypeNames(9) Then
                tb.Direction = 1 : tb.Kind = 9
            ElseIf st0 = AppState.ItemTypeNames(10) Then
                tb.Direction = 0 : tb.Kind = 10
            ElseIf st0 = AppState.ItemTypeNames(3) Then
                tb.Direction = 0 : tb.Kind = 11
            ElseIf st0 = AppState.ItemTypeNames(1) Then
                tb.Direction = 1 : tb.Kind = 12
            ElseIf st0 = AppState.ItemTypeNames(6) Then
                tb.Direction = 1 : tb.Kind = 13
            Else
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.InvalidTypeSuffix())
                Return -1
            End If

            If IsNothing(tab.Rows(ir).Cells(2).Value) Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingNameSuffix())
                Return -1
            End If

            If Trim(tab.Rows(ir).Cells(2).Value.ToString) = UiStrings.EmptyText() Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingNameSuffix())
                Return -1
            End If
            ' The name is trimmed and written back before the 64-character limit is checked, so
            ' surrounding spaces do not count toward the limit.
            tb.Src_Addr = Trim(tab.Rows(ir).Cells(2).Value)
            '--- kiem tra xem co dau cach hay khong
            tab.Rows(ir).Cells(2).Value = tb.Src_Addr

            If Len(tb.Src_Addr.ToString) > 64 Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.NameTooLongSuffix())
                Return -12
            End If

            '--- Dia chi device
            If IsNothing(tab.Rows(ir).Cells(3).Value) = True Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingAddressSuffix())
                Return -1
            End If

            ' An empty address is not an error. It becomes the default prefix plus the one-based
            ' row number, so grid row index 4 gets prefix & "5", and that value then goes through
            ' the identifier check.
            If Trim(tab.Rows(ir).Cells(3).Value.ToString) = UiStrings.EmptyText() Then
                tab.Rows(ir).Cells(3).Value = UiStrings.DefaultAddressPrefix() & (ir + 1).ToString
            End If
            If AppState.IsValidIdentifier(Trim(tab.Rows(ir).Cells(3).Value.ToString)) = False Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.InvalidAddressSuffix())
                Return -5
            End If
            tb.Name = Trim(tab.Rows(ir).Cells(3).Value)
            tab.Rows(ir).Cells(3).Value = tb.Name
            If Len(tb.Name.ToString) > 64 Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.AddressTooLongSuffix())
                Return -12
            End If

            ret = ValidateAndParseRow(tab, 2, ir, 4, bAddNew, tb)
            If ret < 0 Then Return ret

            If tb.AddrType = 6 Then
                ' A combo selection must exist whenever a DataType 6 row is checked, because
                ' CUShort rejects a SelectedIndex of -1.
                tb.StrMode = CUShort(GetMqttStrModeComboBox().SelectedIndex)
            End If

            If IsNothing(tab.Rows(ir).Cells(8).Value) = True Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingPropertySuffix())
                Return -4
            End If

            '--- Kiem tra chuoi dac tinh
            tb.Enable = AppState.ParseDataType(tab.Rows(ir).Cells(8).Value.ToString)

            If IsNothing(tab.Rows(ir).Cells(9).Value) = True Then
                tab.Rows(ir).Cells(9).Value = UiStrings.EmptyText()
            End If

            ' Only the last separated part of the object cell is kept and written back, so a cell
            ' holding "A<sep>B" becomes "B". Split of an empty string still returns one element,
            ' so the UBound test always passes.
            ks = Split(tab.Rows(ir).Cells(9).Value.ToString, UiStrings.ListSeparator(), -1, CompareMethod.Binary)
            If UBound(ks, 1) >= 0 Then
                tab.Rows(ir).Cells(9).Value = ks(UBound(ks, 1))
            End If
            ' Val reads the leading number and gives 0 for text, and the index wraps at 256. For
            ' example "300" gives index 44 and address 2092, and an empty cell gives index 0 and
            ' address 2048.
            tb.LocalAddr = CUInt((Val(tab.Rows(ir).Cells(9).Value) Mod 256 + 256) Mod 256)
            tb.Addr = tb.LocalAddr + 2048

            If CBool(tab.Rows(ir).Cells(10).Value) Then
                tb.Enabled = 1
            Else
                tb.Enabled = 0
            End If
            If tb.Kind = 10 Then
                tb.Enabled = 1
            End If
            ' The normalized 1 or 0 is written back, so the checkbox shows a forced enable.
            tab.Rows(ir).Cells(10).Value = tb.Enabled
            If tb.Enabled <> 0 Then
                _checkedRowCount += 1
            End If

            If IsNothing(tab.Rows(ir).Cells(11).Value) = True Then
                tab.Rows(ir).Cells(11).Value = UiStrings.EmptyText()
            End If
            If tb.Kind = 10 And Trim(CStr(tab.Rows(ir).Cells(11).Value)) = UiStrings.EmptyText() Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingExpressionSuffix())
                Return -11
            End If

            st = Trim(tab.Rows(ir).Cells(11).Value.ToString)
            If ParseParameter(ir, st, tb) < 0 Then
                Return -12
            End If
            ' pA is assigned only on success, so on any error return the caller's record is left
            ' untouched.
            pA = tb
            Return 0
        End Function

        '-------------------------------------------------------------------------------
        '--- Function HandleGridCellClick
        ' Purpose: check data grid cell
        '------------------------------------------------------------------------------
        Private Sub HandleGridCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

            Dim tab As DataGridView = GetMqttGrid()

            If tab.Rows.Count < 1 Then Exit Sub
            Dim i, ik As Integer
            ik = tab.CurrentCell.RowIndex
            i = tab.CurrentCell.ColumnIndex
            If ik < 0 Or i < 0 Then Exit Sub

            ' The assistant opens only from column 6, and it decides from the text in column 4,
            ' two cells to the left.
            If (i <> 6) Then Exit Sub
            If IsNothing(tab.Rows(ik).Cells(i - 2).Value) Then Exit Sub
            Dim st As String = tab.Rows(ik).Cells(i - 2).Value.ToString

            ' The dialog is modal and appears only in DeviceType 12 when either marker occurs in that
            ' text.
            If AppState.DeviceType = 12 And _
                ((InStr(st, UiStrings.EditorKeyA()) > 0) Or (InStr(st, UiStrings.EditorKeyB()) > 0)) Then
                My.Forms.frmCellEditor.ShowDialog()
            End If

            tab = Nothing
        End Sub

        '-------------------------------------------------------------------------------
        '--- Function SetGridCellFontLarge
        ' Purpose: Begin edit
        '------------------------------------------------------------------------------
        Private Sub SetGridCellFontLarge(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)

            If GetMqttGrid().Rows.Count < 1 Then Exit Sub
            Dim i As Integer, ik As Integer
            ik = GetMqttGrid().CurrentCell.RowIndex
            i = GetMqttGrid().CurrentCell.ColumnIndex
            If ik < 0 Or i < 0 Then Exit Sub

            ' The larger font marks the cell being edited, and RefreshGridAfterEdit restores size
            ' 9 when editing ends.
            GetMqttGrid().Rows(ik).Cells(i).Style.Font = New Font(UiStrings.GridFontName(), 10)
        End Sub

        '-------------------------------------------------------------------------------
        '--- Function RefreshGridAfterEdit
        ' Purpose: Gan gia tri khi thay doi gia tri
        '------------------------------------------------------------------------------
        Private Sub RefreshGridAfterEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

            If GetMqttGrid().Rows.Count < 1 Then Exit Sub
            Dim i, ir As Integer
            Dim tab As DataGridView = GetMqttGrid()
            ' The whole grid is normalized and stored again before the current cell is read, so
            ' the font reset applies to the grid as stored.
            NormalizeRowCells(tab, 4)
            SetMqttGrid(tab)

            ir = GetMqttGrid().CurrentCell.RowIndex
            i = GetMqttGrid().CurrentCell.ColumnIndex
            If ir < 0 Or i < 0 Then Exit Sub

            GetMqttGrid().Rows(ir).Cells(i).Style.Font = New Font(UiStrings.GridFontName(), 9)
        End Sub

        '-------------------------------------------------------------------------------
        '--- Function ApplyConfiguration
        ' Purpose: Thay doi gia tri default
        ' Return:       0 : ok
        '               <0: loi
        '------------------------------------------------------------------------------
        Private Function ApplyConfiguration() As Integer

            ' With no selection the mode falls back to index 4, and the combo is updated to show
            ' it.
            If GetSmbModeComboBox().SelectedIndex < 0 Then
                GetSmbModeComboBox().SelectedIndex = 4
            End If

            ' SelectedIndex maps to ModeCode as 0→2, 1→5, 2→7, 3→8 and 4→9. Mode index 0 keeps a
            ' unit the user typed, indices 1 and 2 force the fixed unit, and indices 3 and 4 also
            ' clear the default value.
            Select Case GetSmbModeComboBox().SelectedIndex
                Case 0
                    ' ModeCode and the text-box defaults are set before the list checks run. On a
                    ' -17 return they stay changed, while ListText and the later fields keep their
                    ' old values.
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

            Dim st As String
            ' Only mode indices 0 to 2 use the list. Indices 3 and 4 store an empty list and clear
            ' the box.
            If GetSmbModeComboBox().SelectedIndex < 3 Then
                If Trim(GetListTextBox().Text) = UiStrings.EmptyText() Then GetListTextBox().Text = UiStrings.DefaultListText()

                st = Trim(GetListTextBox().Text)
                ' All alternative separators become ListSeparator before splitting, so the
                ' four-part count holds whichever separator the user typed.
                st = Replace(st, UiStrings.AltSeparator1(), UiStrings.ListSeparator())
                st = Replace(st, UiStrings.AltSeparator2(), UiStrings.ListSeparator())
                st = Replace(st, UiStrings.AltSeparator3(), UiStrings.ListSeparator())
                GetListTextBox().Text = st

                Dim iu() As String = Split(st, UiStrings.ListSeparator(), -1, CompareMethod.Binary)
                ' The shape and conflict checks run only when IsServerList accepts st. Otherwise st
                ' is stored as it is.
                If AppState.IsServerList(st) Then
                    If InStr(st, UiStrings.ListSeparator(), CompareMethod.Binary) <= 0 Or _
                        Len(st) < 7 Then
                        AddInfor(2, 0, UiStrings.InvalidListMessage())
                        Return -17
                    End If
                    If UBound(iu, 1) <> 3 Then
                        AddInfor(2, 0, UiStrings.InvalidListMessage())
                        Return -17
                    End If
                    ' The list must not equal the Catalog entries at items 2 and 4. For group 0
                    ' this always applies, but for groups 1 and 2 it applies only when that
                    ' group's item 0 reads as a number above 0.
                    If st = Catalog.Groups(0).Entries(2).Value.ToString Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage1())
                        Return -17
                    End If
                    If st = Catalog.Groups(0).Entries(4).Value.ToString Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage2())
                        Return -17
                    End If
                    If st = Catalog.Groups(1).Entries(2).Value.ToString And Val(Catalog.Groups(1).Entries(0).Value) > 0 Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage3())
                        Return -17
                    End If
                    If st = Catalog.Groups(1).Entries(4).Value.ToString And Val(Catalog.Groups(1).Entries(0).Value) > 0 Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage4())
                        Return -17
                    End If
                    If st = Catalog.Groups(2).Entries(2).Value.ToString And Val(Catalog.Groups(2).Entries(0).Value) > 0 Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage5())
                        Return -17
                    End If
                    If st = Catalog.Groups(2).Entries(4).Value.ToString And Val(Catalog.Groups(2).Entries(0).Value) > 0 Then
                        AddInfor(2, 0, UiStrings.ListConflictMessage6())
                        Return -17
                    End If
                End If
            Else
                st = UiStrings.EmptyText()
            End If

            AppState.SmbConfig.ListText = st
            GetListTextBox().Text = st
            ' An empty or non-numeric box gives 0 through Val.
            AppState.SmbConfig.DefaultValue = CUInt(Val(GetDefaultValueBox().Text))
            AppState.SmbConfig.UnitText = Trim(GetUnitTextBox().Text)
            AppState.SmbConfig.Period = CInt(Val(GetSmbPeriodBox().Text))
            AppState.SmbConfig.SendExWord = 0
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

            ' The display refresh runs only after every Config field has been written.
            SmbShowDB()
            Return 0
        End Function

        '-------------------------------------------------------------------------------
        '--- Function ValidateDetailRow
        ' Purpose: check one row of the detail grid and build its record
        ' Return:       0 : ok
        '               <0: loi
        '------------------------------------------------------------------------------
        Private Function ValidateDetailRow(ByVal ir As Integer, _
                        ByRef pA As AppState.GridRecord, Optional ByVal DataGridel As DataGridView = Nothing, _
                        Optional ByVal i As Integer = 0) As Integer

            Dim i1 As Integer
            Dim tb As New AppState.GridRecord
            Dim ks As String()
            Dim ret As Integer
            Dim tab As DataGridView
            Dim bAddNew As Boolean = False
            Dim st As String = UiStrings.EmptyText()

            '--- kiem tra su hien hien cua gridview
            If IsNothing(DataGridel) Then
                '--- chua ton tai gridview
                tab = New DataGridView
                tab = GetDetailGrid()
                tab.EndEdit()
            Else
                '--- co ton tai gridview
                tab = DataGridel
                bAddNew = True
            End If

            '--- dinh dang so menu bat dau = 1
            tab.Rows(ir).Cells(0).Value = Format(ir + 1, UiStrings.RowNumberFormat())

            If IsNothing(tab.Rows(ir).Cells(1).Value) Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingTypeSuffix())
                Return -1
            End If

            Dim st0 As String = Trim(tab.Rows(ir).Cells(1).Value.ToString)

            If st0 = AppState.DetailTypeNames(0) Then
                tb.Direction = 0
                tb.Kind = 0
            ElseIf st0 = AppState.DetailTypeNames(1) Then
                tb.Direction = 1
                tb.Kind = 1
            ElseIf st0 = AppState.DetailTypeNames(2) Then
                tb.Direction = 1
                tb.Kind = 6
            ElseIf st0 = AppState.DetailTypeNames(3) Then
                tb.Direction = 0
                tb.Kind = 8
            ElseIf st0 = AppState.DetailTypeNames(4) Then
                tb.Direction = 1
                tb.Kind = 9
            ElseIf st0 = AppState.DetailTypeNames(5) Then
                tb.Direction = 0
                tb.Kind = 10
            Else
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.InvalidTypeSuffix())
                Return -1
            End If

            ret = ValidateAndParseRow(tab, 3, ir, 2, bAddNew, tb)
            If ret < 0 Then Return ret

            ' Outside mode index 4, rows of TypeCode 0 or 1 must have an option selected in column
            ' 6.
            If Not (GetSmbModeComboBox().SelectedIndex = 4) And (tb.Kind = 0 Or tb.Kind = 1) _
                AndAlso IsNothing(tab.Rows(ir).Cells(6).Value) Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingOptionSuffix())
                Return -4
            End If

            ' In mode index 4 the primary value is empty. The detail cell falls back to the
            ' default text, and only the third alternative separator is replaced.
            If GetSmbModeComboBox().SelectedIndex = 4 Then
                tb.Src_Addr = UiStrings.EmptyText()
                If IsNothing(tab.Rows(ir).Cells(7).Value) Then
                    tab.Rows(ir).Cells(7).Value = UiStrings.DefaultDetailText()
                End If
                tb.Name = Replace(tab.Rows(ir).Cells(7).Value.ToString, UiStrings.AltSeparator3(), UiStrings.ListSeparator())
                tab.Rows(ir).Cells(7).Value = tb.Name
            Else
                ' Src_Addr takes the position of the first option name that matches the
                ' trimmed cell text.
                For i1 = 0 To UBound(AppState.OptionNames, 1)
                    If Trim(CStr(tab.Rows(ir).Cells(6).Value)) = AppState.OptionNames(i1) Then
                        tb.Src_Addr = i1
                        Exit For
                    End If
                Next
                If IsNothing(tab.Rows(ir).Cells(7).Value) Then
                    tab.Rows(ir).Cells(7).Value = UiStrings.EmptyText()
                End If
                ' Outside mode index 4 an empty detail is an error rather than getting a default
                ' value.
                If Trim(tab.Rows(ir).Cells(7).Value.ToString) = UiStrings.EmptyText() Then
                    AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingDetailSuffix())
                    Return -3
                End If
                tab.Rows(ir).Cells(7).Value = Replace(tab.Rows(ir).Cells(7).Value.ToString, UiStrings.AltSeparator2(), UiStrings.ListSeparator())
                tab.Rows(ir).Cells(7).Value = Replace(tab.Rows(ir).Cells(7).Value.ToString, UiStrings.AltSeparator1(), UiStrings.ListSeparator())
                tb.Name = Replace(tab.Rows(ir).Cells(7).Value.ToString, UiStrings.AltSeparator3(), UiStrings.ListSeparator())
            End If

            ' Both values are limited to 64 characters after separator replacement.
            If Len(tb.Src_Addr) > 64 Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.AddressTooLongSuffix())
                Return -3
            End If
            If Len(tb.Name.ToString) > 64 Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.DetailTooLongSuffix())
                Return -3
            End If

            If IsNothing(tab.Rows(ir).Cells(8).Value) = True Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingPropertySuffix())
                Return -4
            End If

            '--- Kiem tra chuoi dac tinh
            tb.Enable = AppState.ParseDataType(tab.Rows(ir).Cells(8).Value.ToString)

            If IsNothing(tab.Rows(ir).Cells(9).Value) = True Then
                tab.Rows(ir).Cells(9).Value = UiStrings.EmptyText()
            End If

            ks = Split(tab.Rows(ir).Cells(9).Value.ToString, UiStrings.ListSeparator(), -1, CompareMethod.Binary)
            If UBound(ks, 1) >= 0 Then
                tab.Rows(ir).Cells(9).Value = ks(UBound(ks, 1))
            End If
            tb.LocalAddr = CUInt((Val(tab.Rows(ir).Cells(9).Value) Mod 256 + 256) Mod 256)
            tb.Addr = tb.LocalAddr + 2048

            If CBool(tab.Rows(ir).Cells(10).Value) Then
                tb.Enabled = 1
            Else
                tb.Enabled = 0
            End If
            If tb.Kind = 10 Then
                tb.Enabled = 1
            End If
            tab.Rows(ir).Cells(10).Value = tb.Enabled
            If tb.Enabled <> 0 Then
                _checkedRowCount += 1
            End If

            If IsNothing(tab.Rows(ir).Cells(11).Value) = True Then
                tab.Rows(ir).Cells(11).Value = UiStrings.EmptyText()
            End If
            If tb.Kind = 10 And Trim(CStr(tab.Rows(ir).Cells(11).Value)) = UiStrings.EmptyText() Then
                AddInfor(2, ir, UiStrings.RowErrorPrefix() + CStr(ir + 1) + UiStrings.MissingExpressionSuffix())
                Return -11
            End If

            st = Trim(tab.Rows(ir).Cells(11).Value.ToString)
            If ParseParameter(ir, st, tb) < 0 Then
                Return -12
            End If
            pA = tb
            Return 0
        End Function

        '-----------------------------------------------------------------------------
        Private Sub HandleDetailCellClick(ByVal sender As Object, _
                            ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

            Dim tab As DataGridView = GetDetailGrid()

            If tab.Rows.Count < 1 Then Exit Sub
            Dim k As Integer, ik As Integer

            ik = tab.CurrentCell.RowIndex
            k = tab.CurrentCell.ColumnIndex

            If ik < 0 Or k < 0 Then Exit Sub
            ' The detail grid uses column 4 and reads column 2, keeping the same two-column offset
            ' as the main grid.
            If k <> 4 Then Exit Sub

            If IsNothing(tab.Rows(ik).Cells(k - 2).Value) Then Exit Sub

            Dim sDveAL As String = tab.Rows(ik).Cells(k - 2).Value.ToString
            If AppState.DeviceType = 12 And _
               (InStr(sDveAL, UiStrings.EditorKeyA()) > 0 Or InStr(sDveAL, UiStrings.EditorKeyB()) > 0) Then
                My.Forms.frmCellEditor.ShowDialog()
            End If

            tab = Nothing
        End Sub

        '-----------------------------------------------------------------------------
        '--- Function SetDetailCellFontLarge
        ' Purpose: Begin edit
        '------------------------------------------------------------------------------
        Private Sub SetDetailCellFontLarge(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)

            If GetDetailGrid().Rows.Count < 1 Then Exit Sub
            Dim i As Integer, ik As Integer
            ik = GetDetailGrid().CurrentCell.RowIndex
            i = GetDetailGrid().CurrentCell.ColumnIndex
            If ik < 0 Or i < 0 Then Exit Sub

            GetDetailGrid().Rows(ik).Cells(i).Style.Font = New Font(UiStrings.GridFontName(), 10)
        End Sub

        '-------------------------------------------------------------------------------
        '--- Function RefreshDetailAfterEdit
        ' Purpose: Gan gia tri khi thay doi gia tri
        '------------------------------------------------------------------------------
        Private Sub RefreshDetailAfterEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

            If GetDetailGrid().Rows.Count < 1 Then Exit Sub
            Dim i, ir As Integer
            Dim tab As DataGridView = GetDetailGrid()
            ' The detail grid is normalized with column 2, while the main grid uses column 4.
            NormalizeRowCells(tab, 2)
            SetDetailGrid(tab)

            ir = GetDetailGrid().CurrentCell.RowIndex
            i = GetDetailGrid().CurrentCell.ColumnIndex
            If ir < 0 Or i < 0 Then Exit Sub

            GetDetailGrid().Rows(ir).Cells(i).Style.Font = New Font(UiStrings.GridFontName(), 9)
        End Sub

    End Class
End Namespace
