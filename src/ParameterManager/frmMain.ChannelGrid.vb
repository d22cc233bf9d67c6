' Handles cell events for several grids on the main form and keeps their contents in step with
' shared AppState tables. The dtgpartamodel grid is laid out in blocks of FormTemplates.RowCount
' rows per template, and clicking a group row expands or collapses the rows that follow it. Most
' of the logic serves dtgSetAdd. OnCellValueChanged rebuilds dependent combo cells, fills default
' values and copies a value between rows that share an id; it also records the edited row in
' _pendingRowIndex so that a later Enter press can copy an earlier row's ScanRows entry.
' gChanConfig for a row is zeroed on each value change and rebuilt from columns 1 and 4 in
' CommitCellEdit, while ResolveTypeFlag reads dtgparmodel to set and return isAmr for the current
' device type.
Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Row whose column 0 was last changed in dtgSetAdd. OnCellValueChanged sets it and
    ''' OnEnterKeyDuplicateRow reads it, resetting it to -1 after a successful copy. It starts at 0,
    ''' and an Enter press on row 0 finds no earlier row, so nothing is copied.
    ''' </summary>
    Private _pendingRowIndex As Integer

    ''' <summary>
    ''' Returns -1 unless the unit type is 1. Otherwise it writes the flag into
    ''' gCfgChannel(DeviceType).isAmr and returns it, so every call changes AppState.
    ''' </summary>
    Private Function ResolveTypeFlag() As Integer
        Dim result As Integer
        Dim n As Integer, fieldIndex As Integer, expectedValue As Integer
        Dim rowIndex As Integer
        Dim cellText As String, fields() As String

        ' When ProtocolVersion is not 1, the function returns -1 and leaves isAmr untouched. Every
        ' other branch stores isAmr before returning, so the return value equals
        ' gCfgChannel(DeviceType).isAmr.
        If AppState.ProtocolVersion <> 1 Then
            result = -1
        ElseIf AppState.DeviceType = 16 Or AppState.DeviceType = 18 Then
            AppState.gCfgChannel(AppState.DeviceType).isAmr = 1
            result = AppState.gCfgChannel(AppState.DeviceType).isAmr
        ElseIf AppState.DeviceType <> 2 And AppState.DeviceType <> 3 And AppState.DeviceType <> 17 Then
            AppState.gCfgChannel(AppState.DeviceType).isAmr = 0
            result = AppState.gCfgChannel(AppState.DeviceType).isAmr
        Else
            ' For types 2, 3 and 17 the grid decides the flag. n is the first row to inspect,
            ' fieldIndex is the field within the cell text and expectedValue is the number that
            ' counts as a match. isAmr is first set to the value used when no row matches.
            If AppState.DeviceType = 2 Then
                n = 14
                fieldIndex = 1
                expectedValue = 4
                AppState.gCfgChannel(AppState.DeviceType).isAmr = 0
            End If
            If AppState.DeviceType = 3 Then
                n = 14
                fieldIndex = 1
                expectedValue = 2
                AppState.gCfgChannel(AppState.DeviceType).isAmr = 0
            End If
            If AppState.DeviceType = 17 Then
                n = 13
                fieldIndex = 2
                expectedValue = 1
                AppState.gCfgChannel(AppState.DeviceType).isAmr = 1
            End If
            ' Three rows are checked, one per set, spaced Catalog.RowsPerSet apart. For DeviceType
            ' 3 with a RowsPerSet of 20, that would be rows 14, 34 and 54. dtgparmodel must have
            ' that many rows for the Rows indexer to succeed.
            For i As Integer = 0 To 2 Step 1
                rowIndex = n + i * Catalog.RowsPerSet
                If Not IsNothing(dtgparmodel.Rows(rowIndex).Cells(2).Value) Then
                    cellText = dtgparmodel.Rows(rowIndex).Cells(2).Value.ToString()
                    If Trim(cellText) <> UiStrings.EmptyText() Then
                        ' Both alternate separators are turned into FieldSeparator, so a single
                        ' Split handles any mix of them. For example, a cell that splits into "A"
                        ' and "2" gives field 1 = 2, which is a match for DeviceType 3.
                        cellText = Replace(cellText, UiStrings.SeparatorA(), UiStrings.FieldSeparator())
                        cellText = Replace(cellText, UiStrings.SeparatorB(), UiStrings.FieldSeparator())
                        fields = Split(cellText, UiStrings.FieldSeparator())
                        ' The UBound check skips values with too few fields. Val gives 0 for
                        ' non-numeric text and expectedValue is never 0, so such fields never match.
                        If UBound(fields) >= fieldIndex AndAlso Val(fields(fieldIndex)) = expectedValue Then
                            ' A match inverts the default: type 17 drops to 0, while types 2 and 3
                            ' rise to 1. The first matching row ends the search.
                            If AppState.DeviceType = 17 Then
                                AppState.gCfgChannel(AppState.DeviceType).isAmr = 0
                                Exit For
                            End If
                            AppState.gCfgChannel(AppState.DeviceType).isAmr = 1
                            Exit For
                        End If
                    End If
                End If
            Next
            result = AppState.gCfgChannel(AppState.DeviceType).isAmr
        End If
        Return result
    End Function

    ''' <summary>
    ''' Update dât cho khung xem thông tin
    ''' </summary>
    Private Sub HandleCellValidatingClear(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim curRow As Integer
        Dim curCol As Integer

        ' Reads the grid's current cell rather than e, so it acts on whichever cell is current
        ' when the event fires; CurrentRow and CurrentCell must be set.
        curRow = dtgpartamodel.CurrentRow.Index
        curCol = dtgpartamodel.CurrentCell.ColumnIndex
        InfoGrid.ClearSelection()

        If (curRow >= 0 And curRow < dtgpartamodel.Rows.Count) Then
            If curCol = 2 Then
                ' Column 1 of the current row must hold a value. When its label contains
                ' ViewPartLabel, the info panel is cleared and refilled with
                ' AppState.gInfoViewPart.
                If (InStr(dtgpartamodel.Rows(curRow).Cells(1).Value.ToString, UiStrings.ViewPartLabel()) <> 0) Then
                    InfoGrid.Rows.Clear()
                    Call AddInfor(1, 0, AppState.gInfoViewPart)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' xử lý sự kiện nhấp chut vào data gridview
    ''' </summary>
    Private Sub OnPageCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim curRow As Integer
        Dim curCol As Integer

        curRow = dtgpartamodel.CurrentRow.Index
        curCol = dtgpartamodel.CurrentCell.ColumnIndex

        If (curRow >= 0 And curRow < dtgpartamodel.Rows.Count) Then
            If curCol = 2 Then
                Dim templateIndex As Integer
                Dim optionIndex As Integer

                ' Each template owns FormTemplates.RowCount consecutive rows, so integer division
                ' gives the template. With a RowCount of 12, row 27 belongs to template 2.
                templateIndex = curRow \ FormTemplates.RowCount
                optionIndex = 0
                ' Visibility is updated on every column-2 click, before the extend-flag check
                ' below.
                Call ApplyRowVisibility(curRow)

                If InStr(dtgpartamodel.Rows(curRow).Cells(1).Value.ToString, UiStrings.ExtendFlagLabel()) <> 0 Then
                    If (InStr(dtgpartamodel.Rows(curRow).Cells(2).Value.ToString, UiStrings.EnabledLabel()) <> 0) Then
                        If AppState.DeviceType <> 0 Then
                            ' When the flag is enabled and DeviceType is nonzero, the row just
                            ' above receives the last option of the template's entry 6 list;
                            ' DeviceType 0 gives it the first option instead. curRow must be at
                            ' least 1 for that row to exist.
                            Call AddInfor(0, 0, UiStrings.ExtendInfoFull()) : optionIndex = FormTemplates.Templates(templateIndex).Entries(6).Options.Count - 1
                            dtgpartamodel.Rows(curRow - 1).Cells(curCol).Value = FormTemplates.Templates(templateIndex).Entries(6).Options(optionIndex)
                        Else
                            Call AddInfor(0, 0, UiStrings.ExtendInfoBasic())
                            dtgpartamodel.Rows(curRow - 1).Cells(curCol).Value = FormTemplates.Templates(templateIndex).Entries(6).Options(0)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ApplyRowVisibility(ByVal curRow As Integer)
        ' Acts only on rows whose column 1 contains ExtendGroupLabel. Such a row is treated as the
        ' head of its block, and the following RowCount-1 rows are treated as its children.
        If (InStr(dtgpartamodel.Rows(curRow).Cells(1).Value.ToString, UiStrings.ExtendGroupLabel()) <> 0) Then
            Dim k As Integer
            Dim rowOffset As Integer

            ' k selects the template whose Entries supply each child's default visibility.
            k = curRow \ FormTemplates.RowCount
            rowOffset = curRow Mod FormTemplates.RowCount

            ' Under ProtocolVersion 2 the mode is forced to ExtendModes(1) before it is read, so
            ' that protocol always gets the ExtendModes(1) layout.
            If AppState.ProtocolVersion = 2 And dtgpartamodel.Rows(curRow).Cells(2).Value <> TextHelper.ExtendModes(1) Then
                dtgpartamodel.Rows(curRow).Cells(2).Value = TextHelper.ExtendModes(1)
            End If

            Dim modeText As String
            modeText = Trim(dtgpartamodel.Rows(curRow).Cells(2).Value.ToString)
            ' ExtendModes(0) collapses the block: every child row is hidden and the right-pointing
            ' icon is shown.
            If modeText = TextHelper.ExtendModes(0) Then
                Dim gridRow As Integer

                For gridRow = curRow + 1 To (curRow + FormTemplates.RowCount - 1) Step 1
                    dtgpartamodel.Rows(gridRow).Visible = False
                Next

                dtgpartamodel.Rows(curRow).Cells(0).Value = imgTreeRight.Image
            Else
                ' ExtendModes(1) expands the block and shows the minus icon.
                If (modeText = TextHelper.ExtendModes(1)) Then
                    Dim gridRow As Integer
                    Dim entryIndex As Integer

                    dtgpartamodel.Rows(curRow).Cells(0).Value = imgTreeMinus.Image

                    For gridRow = curRow + 1 To (curRow + FormTemplates.RowCount - 1) Step 1
                        ' entryIndex comes from the absolute row number, so it lines up with the
                        ' template entries only when the block begins at a multiple of RowCount.
                        ' With a RowCount of 12 and curRow 24, rows 25 to 35 map to entries 1 to
                        ' 11.
                        entryIndex = (gridRow Mod FormTemplates.RowCount)

                        ' Under protocol 2, entries 6, 7 and 9 are always hidden; every other
                        ' child follows the template's Visible flag.
                        If AppState.ProtocolVersion = 2 And entryIndex = 6 Then
                            dtgpartamodel.Rows(gridRow).Visible = False
                        ElseIf AppState.ProtocolVersion = 2 And entryIndex = 7 Then
                            dtgpartamodel.Rows(gridRow).Visible = False
                        ElseIf AppState.ProtocolVersion = 2 And entryIndex = 9 Then
                            dtgpartamodel.Rows(gridRow).Visible = False
                        Else
                            dtgpartamodel.Rows(gridRow).Visible = FormTemplates.Templates(k).Entries(entryIndex).Visible
                        End If
                    Next

                    ' The first child row stays hidden in every expanded mode, whatever the
                    ' template says.
                    dtgpartamodel.Rows(curRow + 1).Visible = False
                Else
                    ' ExtendModes(2) gives the same layout as ExtendModes(1). Mode text that
                    ' matches none of the three leaves the rows and the icon unchanged.
                    If (modeText = TextHelper.ExtendModes(2)) Then
                        Dim gridRow As Integer
                        Dim entryIndex As Integer

                        dtgpartamodel.Rows(curRow).Cells(0).Value = imgTreeMinus.Image

                        For gridRow = curRow + 1 To (curRow + FormTemplates.RowCount - 1) Step 1
                            entryIndex = (gridRow Mod FormTemplates.RowCount)

                            If AppState.ProtocolVersion = 2 And entryIndex = 6 Then
                                dtgpartamodel.Rows(gridRow).Visible = False
                            ElseIf AppState.ProtocolVersion = 2 And entryIndex = 7 Then
                                dtgpartamodel.Rows(gridRow).Visible = False
                            ElseIf AppState.ProtocolVersion = 2 And entryIndex = 9 Then
                                dtgpartamodel.Rows(gridRow).Visible = False
                            Else
                                dtgpartamodel.Rows(gridRow).Visible = FormTemplates.Templates(k).Entries(entryIndex).Visible
                            End If
                        Next

                        dtgpartamodel.Rows(curRow + 1).Visible = False
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' xử lý sự kiện rời khỏi combo giá trị
    ''' </summary>
    Private Sub ResetCellBackColor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim curRow As Integer
        Dim curCol As Integer

        ' CurrentRow and CurrentCell of dtgsvparam must be set. Only the background of the current
        ' cell is reset to white.
        curRow = dtgsvparam.CurrentRow.Index
        curCol = dtgsvparam.CurrentCell.ColumnIndex
        InfoGrid.ClearSelection()

        If (curRow >= 0 And curRow < dtgsvparam.Rows.Count) Then
            dtgsvparam.Rows(curRow).Cells(curCol).Style.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' xử lý sự kiện nhấp chuột ngoài dât gridview
    ''' </summary>
    Private Sub OnCellClickClearSelection(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        InfoGrid.ClearSelection()
    End Sub

    ''' <summary>
    ''' xử lý sự kiện thay đổi giá trị cho khung advance
    ''' </summary>
    Private Sub MapCellValueFromLookup(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim curRow As Integer
        Dim curCol As Integer
        Dim i As Integer

        curRow = dtgsvparam.CurrentRow.Index
        curCol = dtgsvparam.CurrentCell.ColumnIndex
        If (curRow >= 0 And curRow < dtgsvparam.Rows.Count) Then
            If curCol = 1 Then
                ' TypeNames and TypeDescriptions are parallel arrays bounded by the flag array,
                ' so the name array must be at least as long. No match leaves column 2 unchanged.
                For i = 0 To UBound(AppState.TypeDescriptions)
                    ' The first TypeNames entry equal to column 1 wins, and its description is
                    ' written to column 2.
                    If dtgsvparam.Rows(curRow).Cells(1).Value = AppState.TypeNames(i) Then
                        dtgsvparam.Rows(curRow).Cells(2).Value = AppState.TypeDescriptions(i)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' xử lý kich thích thông tin thay đổi giá trị
    ''' </summary>
    Private Sub CommitCellEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        ' Only runs when dtgSetAdd has rows. It sets a 10-point font (OnCellValueChanged sets
        ' 9-point) and a white background on the current cell, then updates gChanConfig for the
        ' row.
        If (dtgSetAdd.Rows.Count >= 1) Then
            Dim curRow As Integer
            Dim curCol As Integer

            curRow = dtgSetAdd.CurrentRow.Index
            curCol = dtgSetAdd.CurrentCell.ColumnIndex
            InfoGrid.ClearSelection()

            If (curRow >= 0 And curRow < dtgSetAdd.Rows.Count) Then
                dtgSetAdd.Rows(curRow).Cells(curCol).Style.Font = New Font(UiStrings.GridFontName(), 10.0F)
                dtgSetAdd.Rows(curRow).Cells(curCol).Style.BackColor = Color.White

                ' Editing column 0 on any row from index 2 onward replaces the info panel with
                ' ChannelNoWarning.
                If (curCol = 0 And curRow > 1) Then
                    InfoGrid.Rows.Clear()
                    Call AddInfor(0, 0, UiStrings.ChannelNoWarning())
                End If

                Dim channelIndex As Integer = -1

                If curCol = 1 Then
                    If IsNothing(dtgSetAdd.Rows(curRow).Cells(1).Value) Then Exit Sub

                    ' Channel names are matched against gCfgChannel in order. A blank or unknown
                    ' name leaves gChanConfig unchanged and ends the handler.
                    For i As Integer = 0 To AppState.gCfgChannel.Count - 1 Step 1
                        If dtgSetAdd.Rows(curRow).Cells(1).Value = AppState.gCfgChannel(i).name Then
                            channelIndex = i
                            Exit For
                        End If
                    Next

                    If (channelIndex >= 0) Then
                        ' The channel index is OR-ed into the stored value, not assigned. Bits
                        ' already present are kept; for example, 256 Or 5 = 261.
                        AppState.gChanConfig(curRow) = AppState.gChanConfig(curRow) Or channelIndex
                    Else
                        Exit Sub
                    End If
                End If

                ' A column 4 edit sets or clears the 256 part depending on whether column 2
                ' contains EnabledLabel. Mod 256 keeps only the low byte, so 261 becomes 5 when
                ' enabled, and 5 becomes 261 otherwise.
                If curCol = 4 Then
                    If Not IsNothing(dtgSetAdd.Rows(curRow).Cells(2).Value) Then
                        If InStr(dtgSetAdd.Rows(curRow).Cells(2).Value.ToString, UiStrings.EnabledLabel()) <> 0 Then
                            AppState.gChanConfig(curRow) = AppState.gChanConfig(curRow) Mod 256
                        Else
                            AppState.gChanConfig(curRow) = AppState.gChanConfig(curRow) Mod 256 + 256
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OnCellClickShowDialog(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If (dtgSetAdd.Rows.Count <= 0) Then Exit Sub
        InfoGrid.ClearSelection()
        If IsNothing(dtgSetAdd.CurrentRow) Then Exit Sub
        If IsNothing(dtgSetAdd.CurrentCell) Then Exit Sub
        Dim cellText As String = UiStrings.EmptyText()
        Dim curRow As Integer
        Dim curCol As Integer

        curRow = dtgSetAdd.CurrentRow.Index
        curCol = dtgSetAdd.CurrentCell.ColumnIndex

        If curRow < 0 Or curRow >= dtgSetAdd.Rows.Count Then Exit Sub

        ' A blank column 3 is filled by running OnCellValueChanged directly. That handler reads
        ' the current cell from the grid and never uses its arguments, so passing Nothing is
        ' enough.
        If (curCol = 3 And IsNothing(dtgSetAdd.Rows(curRow).Cells(curCol).Value)) Then
            OnCellValueChanged(Nothing, Nothing)
        End If

        ' Clicking column 7 opens the IOSetup dialog modally when column 5 contains the data input
        ' or data output label. The handler does not return until the dialog closes.
        If (curCol = 7 And Not IsNothing(dtgSetAdd.Rows(curRow).Cells(5).Value)) Then
            cellText = CStr(dtgSetAdd.Rows(curRow).Cells(5).Value)

            If (InStr(cellText, UiStrings.DataInputLabel()) > 0 Or InStr(cellText, UiStrings.DataOutputLabel()) > 0) Then
                My.Forms.IOSetup.ShowDialog()
            End If
        End If
    End Sub

    Private Sub OnCellDoubleClickAddEntry(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        InfoGrid.ClearSelection()

        ' A double-click on an empty list adds a row through icoAdd_Click and then shows
        ' EmptyListMessage in place of whatever the panel held.
        If dtgSetAdd.Rows.Count <= 0 Then
            Call icoAdd_Click(Nothing, Nothing)
            InfoGrid.Rows.Clear()
            Call AddInfor(0, 0, UiStrings.EmptyListMessage())
            Exit Sub
        End If

        Dim curRow As Integer = dtgSetAdd.CurrentRow.Index

        If curRow >= 0 Then
            Dim curCol As Integer = dtgSetAdd.CurrentCell.ColumnIndex

            If curCol >= 0 Then
                ' The info panel is cleared for any valid cell, so a double-click outside the hint
                ' case leaves it empty.
                InfoGrid.Rows.Clear()

                ' The row's header cell must hold a value. A hint appears only for rows whose
                ' header contains HeaderMarker, and only in columns 8 and 9.
                If InStr(dtgSetAdd.Rows(curRow).HeaderCell.Value.ToString, UiStrings.HeaderMarker()) <> 0 Then
                    If curCol = 8 Or curCol = 9 Then
                        Call AddInfor(1, 0, UiStrings.HeaderHintMessage())
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OnEnterKeyDuplicateRow(ByVal sender As Object, ByVal e As KeyEventArgs)
        If dtgSetAdd.Rows.Count >= 1 AndAlso e.KeyCode = Keys.Enter Then
            ' Acts on the row that OnCellValueChanged recorded when column 0 changed, not on the
            ' current row, so moving the selection before pressing Enter still targets the edited
            ' row. After a copy the value is -1, which makes the range guard exit.
            Dim curRow As Integer = _pendingRowIndex

            If curRow < 0 Or curRow >= dtgSetAdd.Rows.Count Then Exit Sub

            ' Val yields 0 for non-numeric text, and the 1 to 255 range check then ends the
            ' handler.
            Dim idValue As Integer = CInt(Val(dtgSetAdd.Rows(curRow).Cells(0).Value))

            If idValue < 1 Or idValue > 255 Then Exit Sub

            ' Only earlier rows are searched, because i runs up to curRow and skips it. The first
            ' ScanRows entry with the same Number becomes the source, with ScanRows indexed by
            ' grid row. For example, id 12 typed in row 3 copies from row 1 when row 1 is the
            ' first row with Number 12.
            For i As Integer = 0 To curRow Step 1
                If i <> curRow And AppState.ScanRows(i).Number = idValue Then
                    AppState.ScanRows(curRow).Number = idValue
                    AppState.ScanRows(curRow).TypeIndex = AppState.ScanRows(i).TypeIndex
                    AppState.ScanRows(curRow).NameIndex = AppState.ScanRows(i).NameIndex
                    AppState.ScanRows(curRow).EntryAddress = AppState.ScanRows(i).EntryAddress
                    AppState.ScanRows(curRow).EntryType = AppState.ScanRows(i).EntryType
                    AppState.ScanRows(curRow).DisplayFlag = AppState.ScanRows(i).DisplayFlag
                    AppState.ScanRows(curRow).SubTypeIndex = AppState.ScanRows(i).SubTypeIndex
                    AppState.ScanRows(curRow).Channel = AppState.ScanRows(i).Channel

                    ' Zone mode follows only when the source NameIndex is above 10 or the copied TypeIndex is
                    ' 6; otherwise the row keeps its own.
                    If AppState.ScanRows(i).NameIndex > 10 Or AppState.ScanRows(curRow).TypeIndex = 6 Then
                        AppState.ScanRows(curRow).ParamIndex = AppState.ScanRows(i).ParamIndex
                    End If

                    ' Baud and double-current values are copied only for TypeIndex 4, 5 and 7.
                    If AppState.ScanRows(curRow).TypeIndex = 4 Or AppState.ScanRows(curRow).TypeIndex = 5 Or AppState.ScanRows(curRow).TypeIndex = 7 Then
                        AppState.ScanRows(curRow).HighValue = AppState.ScanRows(i).HighValue
                        AppState.ScanRows(curRow).LowValue = AppState.ScanRows(i).LowValue
                    End If

                    ' Comment and BlockEnd are cleared rather than copied.
                    AppState.ScanRows(curRow).Comment = UiStrings.EmptyText()
                    AppState.ScanRows(curRow).BlockEnd = UiStrings.EmptyText()

                    ' The copy above changed only AppState.ScanRows; PopulateGrid is then called
                    ' for this row.
                    PopulateGrid(curRow)

                    ' Clearing the pending index stops a second Enter press from repeating the
                    ' copy. When no earlier row matches, the index stays set and a later Enter
                    ' press searches again.
                    _pendingRowIndex = -1
                    Exit Sub
                End If

            Next

        End If
    End Sub

    ''' <summary>
    ''' Main handler for dtgSetAdd edits, working from the grid's current cell. The steps run in
    ''' order: record the pending row, reset gChanConfig, check id conflicts, rebuild the column 3
    ''' and column 5 combo cells, fill column 11 defaults and rewrite column 7. An Exit Sub in any
    ''' step skips every step after it.
    ''' </summary>
    Private Sub OnCellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim curRow As Integer
        Dim curCol As Integer

        If (dtgSetAdd.Rows.Count >= 1) Then
            curRow = dtgSetAdd.CurrentRow.Index
            curCol = dtgSetAdd.CurrentCell.ColumnIndex

            If (curRow >= 0 And curRow < dtgSetAdd.Rows.Count) Then
                dtgSetAdd.Rows(curRow).Cells(curCol).Style.Font = New Font(UiStrings.GridFontName(), 9.0F)

                Dim channelIndex As Integer = -1
                Dim nameIndex As Integer = -1
                Dim cellTexts(1) As String
                Dim valConfig As Integer = AppState.gChanConfig(curRow)
                Dim conflictRow As Integer = -1
                Dim secondText As String = UiStrings.EmptyText()
                Dim firstText As String = UiStrings.EmptyText()

                If curCol = 0 Then
                    ' When the id column changes, the row is remembered for
                    ' OnEnterKeyDuplicateRow.
                    _pendingRowIndex = curRow
                End If

                ' gChanConfig for the row is zeroed on every change in any column; CommitCellEdit
                ' rebuilds it from columns 1 and 4.
                AppState.gChanConfig(curRow) = 0

                ' Columns 1, 2, 10 and 11 are checked across rows that share the same column 0 id.
                ' Ids compare by Val and values compare as trimmed text. The first other row with
                ' a different value is the conflict; for example, if rows 0 and 2 both have id 5,
                ' row 0 column 10 is "A" and row 2 is changed to "B", conflictRow is 0.
                If (Not IsNothing(dtgSetAdd.Rows(curRow).Cells(0).Value) And (curCol = 1 Or curCol = 2 Or curCol = 10 Or curCol = 11)) Then
                    For i As Integer = 0 To dtgSetAdd.Rows.Count - 1 Step 1
                        If Not IsNothing(dtgSetAdd.Rows(i).Cells(0).Value) Then
                            If (Not IsNothing(dtgSetAdd.Rows(i).Cells(curCol).Value)) Then
                                If (Not IsNothing(dtgSetAdd.Rows(curRow).Cells(curCol).Value)) Then
                                    If (i <> curRow And Val(dtgSetAdd.Rows(i).Cells(0).Value) = Val(dtgSetAdd.Rows(curRow).Cells(0).Value)) Then
                                        If (Trim(dtgSetAdd.Rows(i).Cells(curCol).Value.ToString) <> Trim(dtgSetAdd.Rows(curRow).Cells(curCol).Value.ToString)) Then
                                            conflictRow = i
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' Empty cells become EmptyText so the ToString calls below cannot hit Nothing.
                    If IsNothing(dtgSetAdd.Rows(curRow).Cells(curCol).Value) Then dtgSetAdd.Rows(curRow).Cells(curCol).Value = UiStrings.EmptyText()

                    ' A conflict prompts only when IsSetValue accepts the new value;
                    ' other values may differ across rows without notice.
                    If (conflictRow >= 0 And AppState.IsSetValue(Trim(dtgSetAdd.Rows(curRow).Cells(curCol).Value.ToString)) = True) Then
                        If AppState.gViewInforNotice = 0 Then
                            ' The prompt is built from the id, the column header with HeaderSuffix
                            ' removed and the new value. Both gViewInforNotice branches compose it
                            ' from the same parts.
                            firstText = UiStrings.ConflictNoticeStart() + dtgSetAdd.Rows(curRow).Cells(0).Value.ToString + UiStrings.ConflictNoticeColumn() + Replace(dtgSetAdd.Columns(curCol).HeaderCell.Value.ToString, UiStrings.HeaderSuffix(), UiStrings.EmptyText()) + UiStrings.ConflictNoticeValue() + dtgSetAdd.Rows(curRow).Cells(curCol).Value.ToString + UiStrings.ConflictNoticeEnd()
                            secondText = UiStrings.ConflictNoticeTitle()
                        Else
                            firstText = UiStrings.ConflictNoticeStart() + dtgSetAdd.Rows(curRow).Cells(0).Value.ToString + UiStrings.ConflictNoticeColumn() + Replace(dtgSetAdd.Columns(curCol).HeaderCell.Value.ToString, UiStrings.HeaderSuffix(), UiStrings.EmptyText()) + UiStrings.ConflictNoticeValue() + dtgSetAdd.Rows(curRow).Cells(curCol).Value.ToString + UiStrings.ConflictNoticeEnd()
                            secondText = UiStrings.ConflictNoticeTitle()
                        End If

                        If MsgBox(firstText, vbYesNo + vbQuestion, secondText) = vbYes Then
                            ' On Yes, every other row with the same id receives the new value, not
                            ' just the conflicting row.
                            For i As Integer = 0 To dtgSetAdd.Rows.Count - 1 Step 1
                                If Not IsNothing(dtgSetAdd.Rows(i).Cells(0).Value) Then
                                    If (i <> curRow And Val(dtgSetAdd.Rows(i).Cells(0).Value) = Val(dtgSetAdd.Rows(curRow).Cells(0).Value)) Then
                                        dtgSetAdd.Rows(i).Cells(curCol).Value = dtgSetAdd.Rows(curRow).Cells(curCol).Value
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If

                ' channelIndex and nameIndex stay -1 when column 1 or column 2 is Nothing, or when
                ' column 1 names no configured channel.
                If (curCol <= 7) Then
                    If (Not IsNothing(dtgSetAdd.Rows(curRow).Cells(1).Value)) Then
                        For i As Integer = 0 To AppState.gCfgChannel.Count - 1 Step 1
                            If dtgSetAdd.Rows(curRow).Cells(1).Value = AppState.gCfgChannel(i).name Then
                                channelIndex = i
                                Exit For
                            End If
                        Next
                    End If

                    If (Not IsNothing(dtgSetAdd.Rows(curRow).Cells(2).Value)) Then
                        nameIndex = AppState.InterfaceIndex(dtgSetAdd.Rows(curRow).Cells(2).Value.ToString)
                    End If

                    If ((curCol = 1 Or curCol = 2) Or IsNothing(dtgSetAdd.Rows(curRow).Cells(3).Value)) Then
                        ' Without a known channel the handler ends here, which also skips the
                        ' column 5, column 11 and column 7 steps.
                        If channelIndex < 0 Then Exit Sub

                        Dim cbInput As DataGridViewComboBoxCell
                        cbInput = New DataGridViewComboBoxCell()
                        cbInput.FlatStyle = FlatStyle.Popup
                        cbInput.Style.ForeColor = Color.Navy
                        cbInput.Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                        ' A nameIndex below 10, including -1 when column 2 is Nothing, lists the
                        ' catalog inputs for the channel and defaults column 4 to 100. Any other
                        ' value lists option labels and defaults column 4 to 40. The default
                        ' applies whenever Val of column 4 is 0, so an explicit 0 is also
                        ' replaced.
                        If nameIndex < 10 Then
                            Catalog.CreateDevicePrecise(AppState.ProtocolVersion, channelIndex)
                            cbInput.Items.AddRange(Catalog.gCfgInputsInRange(channelIndex).ToArray())

                            If Val(dtgSetAdd.Rows(curRow).Cells(4).Value) = 0 Then
                                dtgSetAdd.Rows(curRow).Cells(4).Value = 100
                            End If
                        Else
                            FormTemplates.PopulateOptionLabels(AppState.ProtocolVersion, channelIndex)
                            cbInput.Items.AddRange(FormTemplates.OptionLabels(channelIndex).ToArray())

                            If Val(dtgSetAdd.Rows(curRow).Cells(4).Value) = 0 Then
                                dtgSetAdd.Rows(curRow).Cells(4).Value = 40
                            End If
                        End If

                        ' A new combo cell object replaces column 3, so its item list matches the
                        ' current channel and name.
                        dtgSetAdd.Rows(curRow).Cells(3) = cbInput
                    End If

                    If (curCol = 1 Or curCol = 3 Or IsNothing(dtgSetAdd.Rows(curRow).Cells(5).Value)) Then
                        If channelIndex < 0 Then Exit Sub

                        Dim cbFunc As DataGridViewComboBoxCell
                        cbFunc = New DataGridViewComboBoxCell()
                        cbFunc.FlatStyle = FlatStyle.Popup
                        cbFunc.Style.ForeColor = Color.Navy

                        If IsNothing(dtgSetAdd.Rows(curRow).Cells(3).Value) Then
                            dtgSetAdd.Rows(curRow).Cells(3).Value = UiStrings.EmptyText()
                        End If

                        ' gViewInforNotice picks which pair of marker and setting texts is
                        ' searched for.
                        If AppState.gViewInforNotice = 0 Then
                            firstText = UiStrings.KeyMarkerFirst()
                            secondText = UiStrings.KeySettingFirst()
                        Else
                            firstText = UiStrings.KeyMarkerSecond()
                            secondText = UiStrings.KeySettingSecond()
                        End If

                        ' A column 3 that is not EmptyText and lacks the marker gets a list from
                        ' gCfgWrdFunc. If column 1 or column 3 contains the setting text, that
                        ' list is strWrdFunc (channel 18 offers only its first entry); otherwise
                        ' it is strWrdNone. Any other column 3 value gets the single BindingText
                        ' item, preselected.
                        If (dtgSetAdd.Rows(curRow).Cells(3).Value.ToString <> UiStrings.EmptyText() And InStr(dtgSetAdd.Rows(curRow).Cells(3).Value.ToString, firstText) <= 0) Then
                            If Not IsNothing(dtgSetAdd.Rows(curRow).Cells(1).Value) Then cellTexts(0) = dtgSetAdd.Rows(curRow).Cells(1).Value.ToString

                            If Not IsNothing(dtgSetAdd.Rows(curRow).Cells(3).Value) Then cellTexts(1) = dtgSetAdd.Rows(curRow).Cells(3).Value.ToString

                            ' A cellTexts entry stays Nothing when its cell is Nothing; InStr
                            ' treats Nothing as an empty string and returns 0, so that entry never
                            ' matches.
                            If InStr(cellTexts(0), secondText) > 0 Or InStr(cellTexts(1), secondText) > 0 Then
                                If channelIndex = 18 Then
                                    cbFunc.Items.Add(AppState.gCfgWrdFunc(channelIndex).strWrdFunc(0))
                                Else
                                    cbFunc.Items.AddRange(AppState.gCfgWrdFunc(channelIndex).strWrdFunc)
                                End If
                            Else
                                cbFunc.Items.AddRange(AppState.gCfgWrdFunc(channelIndex).strWrdNone)
                            End If
                        Else
                            cbFunc.Items.Add(UiStrings.BindingText())
                            cbFunc.Value = UiStrings.BindingText()
                        End If

                        dtgSetAdd.Rows(curRow).Cells(5) = cbFunc
                    End If

                    ' Column 11 defaults are applied only after a column 3 change, and only into a
                    ' column 11 that is Nothing or EmptyText after trimming, so any other value
                    ' the user typed there is kept.
                    If (curCol = 3 And (IsNothing(dtgSetAdd.Rows(curRow).Cells(11).Value) OrElse dtgSetAdd.Rows(curRow).Cells(11).Value.ToString().Trim() = UiStrings.EmptyText())) Then
                        ' A nameIndex of exactly 10 still reaches these defaults, even though
                        ' it took the option-label branch above.
                        If nameIndex > 10 Then Exit Sub
                        If IsNothing(dtgSetAdd.Rows(curRow).Cells(3).Value) Then dtgSetAdd.Rows(curRow).Cells(3).Value = UiStrings.EmptyText()
                        secondText = dtgSetAdd.Rows(curRow).Cells(3).Value.ToString

                        ' A column 3 equal to EmptyText leaves column 11 unchanged and ends the
                        ' handler.
                        If secondText = UiStrings.EmptyText() Then Exit Sub

                        ' Defaults depend on channelIndex, and channels not listed get none.
                        ' Channels 3 and 12 choose between two values by whether column 3 contains
                        ' the Localize result. Channels 6 and 12 also put 1 into column 12 when it
                        ' is Nothing or EmptyText.
                        Select Case channelIndex
                            Case 1
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 4998

                            Case 2
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 4998

                            Case 3
                                firstText = TextHelper.Localize(UiStrings.KeySettingFirst(), UiStrings.KeySettingSecond())

                                If InStr(secondText, firstText) <= 0 Then
                                    dtgSetAdd.Rows(curRow).Cells(11).Value = 9600
                                Else
                                    dtgSetAdd.Rows(curRow).Cells(11).Value = 44818
                                End If

                            Case 4
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 102

                            Case 5
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 102

                            Case 6
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 502

                                If (IsNothing(dtgSetAdd.Rows(curRow).Cells(12).Value) OrElse dtgSetAdd.Rows(curRow).Cells(12).Value.ToString.Trim() = UiStrings.EmptyText()) Then
                                    dtgSetAdd.Rows(curRow).Cells(12).Value = 1
                                End If

                            Case 7
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 102

                            Case 9
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 8501

                            Case 11
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 18245

                            Case 12
                                firstText = TextHelper.Localize(UiStrings.DataInputLabel(), UiStrings.DataOutputLabel())

                                If InStr(secondText, firstText) <= 0 Then
                                    dtgSetAdd.Rows(curRow).Cells(11).Value = 502

                                    If (IsNothing(dtgSetAdd.Rows(curRow).Cells(12).Value) OrElse dtgSetAdd.Rows(curRow).Cells(12).Value.ToString.Trim() = UiStrings.EmptyText()) Then
                                        dtgSetAdd.Rows(curRow).Cells(12).Value = 1
                                    End If
                                Else
                                    ' When column 3 contains that text, column 12 is set to 0 even
                                    ' if it already held a value.
                                    dtgSetAdd.Rows(curRow).Cells(11).Value = 12939
                                    dtgSetAdd.Rows(curRow).Cells(12).Value = 0
                                End If

                            Case 15
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 44818

                            Case 16
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 44818

                            Case 20
                                dtgSetAdd.Rows(curRow).Cells(11).Value = 8193
                        End Select

                    End If

                    ' For channel 6, the column 7 text is replaced with ExtractAddressType's
                    ' result. numCheck starts at -1, and column 5 changes only when numCheck is
                    ' non-negative after the call, taking that entry of strWrdNone.
                    If (curCol = 7 And channelIndex = 6) Then
                        If (IsNothing(dtgSetAdd.CurrentCell.Value)) Then dtgSetAdd.CurrentCell.Value = UiStrings.EmptyText()
                        Dim numCheck As Integer = -1

                        secondText = dtgSetAdd.CurrentCell.Value.ToString
                        dtgSetAdd.Rows(curRow).Cells(curCol).Value = AppState.ExtractAddressType(secondText, numCheck, False)

                        If (numCheck >= 0) Then
                            dtgSetAdd.Rows(curRow).Cells(5).Value = AppState.gCfgWrdFunc(channelIndex).strWrdNone(numCheck)
                        End If
                    End If
                End If

            End If
        End If
    End Sub

End Class
End Namespace
