' Row commands for the form's grids: building and resolving the output/command entries of a combo
' cell, and deleting, reloading, clearing and bulk-copying rows in whichever panels are visible.
' Each command handler tests every panel's Visible flag in a separate If block rather than ElseIf,
' so each visible panel is handled, and an Exit Sub in one block also skips all blocks after it.
' The IoIn, details and upload grids are mirrored in Core.AppState.IoInRows, ScanRows and PLCAddr,
' and PLCAddr is shared by all four upload grids. Delete, reload and clear keep these arrays in
' step with the grids and set SaveButton.Enabled, while deleting by key and copying change only
' grid cells.
Namespace ParameterManager
Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills a combo cell with the current device's output names, taken from OutputNames when its
    ''' LibType is 0 and from AltOutputNames otherwise, followed by CommandNames, and returns the
    ''' resulting item count. Outputs therefore sit at item positions from 0 with the commands after
    ''' them, whereas SetComboCellValue and FindComboIndex give commands the codes 101 onward, so a
    ''' code is not a position in Items.
    ''' </summary>
    Private Function PopulateComboItems(ByRef cell As DataGridViewComboBoxCell) As Integer
        If Core.AppState.DeviceType = 1 And Core.AppState.DeviceType = 19 Then cell.Items.Add(Resources.UiStrings.ExtraOptionText())
        ' LibType picks the name table here and again in SetComboCellValue and FindComboIndex; the
        ' three must make the same choice or codes and texts stop matching.
        If Core.AppState.DeviceInfo(Core.AppState.DeviceType).LibType = 0 Then
            cell.Items.AddRange(Core.AppState.DeviceLibs(Core.AppState.DeviceType).OutputNames)
        Else
            cell.Items.AddRange(Core.AppState.DeviceLibs(Core.AppState.DeviceType).AltOutputNames)
        End If
        cell.Items.AddRange(Core.AppState.CommandNames)
        Return cell.Items.Count
    End Function

    ''' <summary>
    ''' Turns a stored code into display text: a code inside the active output table becomes that
    ''' output name, codes 101 to 105 become CommandNames(code - 101), and any other code resets the
    ''' cell to the first command. Because index is ByRef the reset also sets the caller's variable
    ''' to 101, and the return value 1 reports that; 0 means the code was kept. Example: code 103
    ''' shows CommandNames(2); code 100 with 40 outputs fits neither range, so the cell shows
    ''' CommandNames(0), index becomes 101 and the result is 1.
    ''' </summary>
    Private Function SetComboCellValue(ByRef index As Integer, ByRef cell As DataGridViewComboBoxCell) As Integer
        If Core.AppState.DeviceType = 1 And Core.AppState.DeviceType = 19 And index = 106 Then
            cell.Value = Resources.UiStrings.ExtraOptionText()
            Return 0
        End If
        ' The output range is tested before the command range, so a code is read as an output
        ' whenever the output table is long enough to contain it, even above 100.
        If Core.AppState.DeviceInfo(Core.AppState.DeviceType).LibType = 0 Then
            If index >= 0 And index < Core.AppState.DeviceLibs(Core.AppState.DeviceType).OutputNames.Count Then
                cell.Value = Core.AppState.DeviceLibs(Core.AppState.DeviceType).OutputNames(index)
                Return 0
            End If
        Else
            If index >= 0 And index < Core.AppState.DeviceLibs(Core.AppState.DeviceType).AltOutputNames.Count Then
                cell.Value = Core.AppState.DeviceLibs(Core.AppState.DeviceType).AltOutputNames(index)
                Return 0
            End If
        End If
        If index > 100 And index <= 105 Then
            cell.Value = Core.AppState.CommandNames(index - 101)
            Return 0
        Else
            cell.Value = Core.AppState.CommandNames(0) 'Unknown value, reset to the first command
            ' Keeps the caller's code in line with the text now shown in the cell.
            index = 101
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Reverse of SetComboCellValue: the text is looked up in the active output table first, giving
    ''' its 0-based position, then in CommandNames, giving 101 plus its position, and -1 comes back
    ''' when neither holds it. Array.IndexOf uses exact, case-sensitive string equality, and a name
    ''' found in both tables resolves to the output. Example: the third command name yields 103,
    ''' which SetComboCellValue maps back to the same text.
    ''' </summary>
    Private Function FindComboIndex(ByVal text As String) As Integer
        Dim index As Integer = -1
        If Core.AppState.DeviceType = 1 And Core.AppState.DeviceType = 19 And text = Resources.UiStrings.ExtraOptionText() Then
            Return 106
        End If
        If Core.AppState.DeviceInfo(Core.AppState.DeviceType).LibType = 0 Then
            index = Array.IndexOf(Core.AppState.DeviceLibs(Core.AppState.DeviceType).OutputNames, text)
        Else
            index = Array.IndexOf(Core.AppState.DeviceLibs(Core.AppState.DeviceType).AltOutputNames, text)
        End If
        If index < 0 Then
            index = Array.IndexOf(Core.AppState.CommandNames, text)
            ' Only a real hit is offset, so a missing name still returns -1 rather than 100.
            If index >= 0 Then
                index = index + 101
            End If
        End If
        Return index
    End Function

    ''' <summary>
    ''' DeleteSelectedRows does not read its arguments, so Nothing is passed for both.
    ''' </summary>
    Private Sub OnDeleteClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Call DeleteSelectedRows(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Deletes one row, or one two-row channel in the details grid, from each visible panel after a
    ''' Yes/No prompt. A grid with one row (two for the details grid) needs no selection and its
    ''' first row is targeted directly; otherwise the first selected row is used, and the user is
    ''' warned and nothing changes when no row is selected. Only the IoIn block also shifts its
    ''' backing array; the other blocks remove grid rows alone.
    ''' </summary>
    Private Sub DeleteSelectedRows(ByVal sender As Object, ByVal e As System.EventArgs) 'For removing single items
        Dim rowIndex As Integer

        Call InfoGrid.ClearSelection()
        Core.AppState.SearchHits.Clear()
        If IoInPanel.Visible Then '_IOin_ item output
            If dtgsvparam.Rows.Count <= 0 Then Exit Sub
            If dtgsvparam.Rows.Count <= 1 Then
                rowIndex = 0
            Else
                If dtgsvparam.SelectedRows.Count < 1 Then
                    Call MsgBox(Resources.UiStrings.NoRowSelectedMessage(), MsgBoxStyle.Exclamation, Resources.UiStrings.DeleteItemTitle())
                    Exit Sub
                Else
                    rowIndex = dtgsvparam.SelectedRows.Item(0).Index
                End If
            End If
            ' RemoveAt throws for an index outside the grid, so an out-of-range selection ends the
            ' method instead.
            If rowIndex < 0 Or rowIndex >= dtgsvparam.Rows.Count Then Exit Sub
            ' The prompt shows a 1-based row number: + binds tighter than &, so row index 2 is
            ' displayed as 3.
            If MsgBox(Resources.UiStrings.DeleteRowPrefix() & rowIndex + 1 & Resources.UiStrings.DeleteRowSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.DeleteItemTitle()) <> MsgBoxResult.Yes Then Exit Sub
            dtgsvparam.Rows.RemoveAt(rowIndex)
            ' Shift the stored records down by one so that record i still belongs to grid row i.
            ' Example: 5 rows, row 1 deleted, grid now has 4 rows; the loop copies 2 to 1, 3 to 2
            ' and 4 to 3, and slot 4 gets Address 0.
            If rowIndex <= dtgsvparam.Rows.Count Then
                ' Reads up to slot Count, which was the last row before the delete, so IoInRows
                ' must hold at least as many records as the grid had rows.
                For i As Integer = rowIndex To dtgsvparam.Rows.Count - 1
                    Core.AppState.IoInRows(i) = Core.AppState.IoInRows(i + 1)
                Next
                Core.AppState.IoInRows(dtgsvparam.Rows.Count).Address = 0
                Call FillIndexedRows()
            End If
            ' Marks the page as changed; AddMenuItem always follows the Save button's state.
            SaveButton.Enabled = True
            AddMenuItem.Enabled = SaveButton.Enabled
        End If
        If DetailsPanel.Visible Then '_user_ output combo
            If dtgSetAdd.Rows.Count <= 0 Then Exit Sub
            ' Details rows come in pairs, one channel per two rows, so a grid of two rows or fewer
            ' holds at most one channel and row 0 is taken without a selection.
            If dtgSetAdd.Rows.Count <= 2 Then
                rowIndex = 0
            Else
                If dtgSetAdd.SelectedRows.Count < 1 Then
                    Call MsgBox(Resources.UiStrings.SelectUserRowMessage(), MsgBoxStyle.Exclamation, Resources.UiStrings.UserOutputTitle())
                    Exit Sub
                Else
                    rowIndex = dtgSetAdd.SelectedRows.Item(0).Index
                End If
            End If
            If rowIndex Mod 2 <> 0 Then rowIndex = rowIndex - 1 'Sometimes user clicks on Index cell instead of NumCh, fix it
            If rowIndex < 0 Or rowIndex >= dtgSetAdd.Rows.Count Then Exit Sub
            ' The channel shown is rowIndex / 2 + 1; rowIndex is even here, so row 4 is reported
            ' as channel 3.
            If MsgBox(Resources.UiStrings.DeleteChannelPrefix() & Format(rowIndex / 2 + 1, Resources.UiStrings.ChannelNumberFormat()) & Resources.UiStrings.DeleteChannelSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.UserOutputTitle()) <> MsgBoxResult.Yes Then Exit Sub
            ' Removing at the same index twice deletes the pair, because after the first RemoveAt
            ' the partner row moves up into rowIndex. Example: rows 0 to 5 with row 3 selected
            ' give rowIndex 2, rows 2 and 3 go, and four rows remain.
            dtgSetAdd.Rows.RemoveAt(rowIndex)
            ' Skipped when no row follows, so an unpaired final row is removed alone.
            If rowIndex < dtgSetAdd.Rows.Count Then dtgSetAdd.Rows.RemoveAt(rowIndex)
            SaveButton.Enabled = True
            AddMenuItem.Enabled = SaveButton.Enabled
        End If
        ' Upload grids follow the IoIn steps but only lose the grid row; PLCAddr is not touched
        ' here.
        If UploadPanel.Visible And SqlPanel.Visible Then
            If SqlGrid.Rows.Count <= 0 Then Exit Sub
            If SqlGrid.Rows.Count <= 1 Then
                rowIndex = 0
            Else
                If SqlGrid.SelectedRows.Count < 1 Then
                    Call MsgBox(Resources.UiStrings.NoRowSelectedMessage(), MsgBoxStyle.Exclamation, Resources.UiStrings.SqlTitle())
                    Exit Sub
                Else
                    rowIndex = SqlGrid.SelectedRows.Item(0).Index
                End If
            End If
            If rowIndex < 0 Or rowIndex >= SqlGrid.Rows.Count Then Exit Sub
            If MsgBox(Resources.UiStrings.DeleteRowPrefix() & rowIndex + 1 & Resources.UiStrings.DeleteRowSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.SqlTitle()) <> MsgBoxResult.Yes Then Exit Sub
            SqlGrid.Rows.RemoveAt(rowIndex)
            SaveButton.Enabled = True
            AddMenuItem.Enabled = SaveButton.Enabled
        End If
        ' Same steps for the MQTT grid; because the checks are independent, a row is deleted from
        ' every upload sub-panel that is visible.
        If UploadPanel.Visible And MqttPanel.Visible Then
            If GetMqttGrid.Rows.Count <= 0 Then Exit Sub
            If GetMqttGrid.Rows.Count <= 1 Then
                rowIndex = 0
            Else
                If GetMqttGrid.SelectedRows.Count < 1 Then
                    Call MsgBox(Resources.UiStrings.NoRowSelectedMessage(), MsgBoxStyle.Exclamation, Resources.UiStrings.MqttTitle())
                    Exit Sub
                Else
                    rowIndex = GetMqttGrid.SelectedRows.Item(0).Index
                End If
            End If
            If rowIndex < 0 Or rowIndex >= GetMqttGrid.Rows.Count Then Exit Sub
            If MsgBox(Resources.UiStrings.DeleteRowPrefix() & rowIndex + 1 & Resources.UiStrings.DeleteRowSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.MqttTitle()) <> MsgBoxResult.Yes Then Exit Sub
            GetMqttGrid.Rows.RemoveAt(rowIndex)
            SaveButton.Enabled = True
            AddMenuItem.Enabled = SaveButton.Enabled
        End If
        If UploadPanel.Visible And CustomPanel.Visible Then
            If CustomGrid.Rows.Count <= 0 Then Exit Sub
            If CustomGrid.Rows.Count <= 1 Then
                rowIndex = 0
            Else
                If CustomGrid.SelectedRows.Count < 1 Then
                    Call MsgBox(Resources.UiStrings.NoRowSelectedMessage(), MsgBoxStyle.Exclamation, Resources.UiStrings.CustomTitle())
                    Exit Sub
                Else
                    rowIndex = CustomGrid.SelectedRows.Item(0).Index
                End If
            End If
            If rowIndex < 0 Or rowIndex >= CustomGrid.Rows.Count Then Exit Sub
            If MsgBox(Resources.UiStrings.DeleteRowPrefix() & rowIndex + 1 & Resources.UiStrings.DeleteRowSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.CustomTitle()) <> MsgBoxResult.Yes Then Exit Sub
            CustomGrid.Rows.RemoveAt(rowIndex)
            SaveButton.Enabled = True
            AddMenuItem.Enabled = SaveButton.Enabled
        End If
        If UploadPanel.Visible And GetUrlPanel.Visible Then
            If GetUrlGrid.Rows.Count <= 0 Then Exit Sub
            If GetUrlGrid.Rows.Count <= 1 Then
                rowIndex = 0
            Else
                If GetUrlGrid.SelectedRows.Count < 1 Then
                    Call MsgBox(Resources.UiStrings.NoRowSelectedMessage(), MsgBoxStyle.Exclamation, Resources.UiStrings.UrlTitle())
                    Exit Sub
                Else
                    rowIndex = GetUrlGrid.SelectedRows.Item(0).Index
                End If
            End If
            If rowIndex < 0 Or rowIndex >= GetUrlGrid.Rows.Count Then Exit Sub
            If MsgBox(Resources.UiStrings.DeleteRowPrefix() & rowIndex + 1 & Resources.UiStrings.DeleteRowSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.UrlTitle()) <> MsgBoxResult.Yes Then Exit Sub
            GetUrlGrid.Rows.RemoveAt(rowIndex)
            SaveButton.Enabled = True
            AddMenuItem.Enabled = SaveButton.Enabled
        End If
    End Sub

    Private Sub OnRefreshClick(ByVal sender As Object, ByVal e As EventArgs)
        Call ReloadAllGrids(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds stored records from the visible grids: each row is passed to a per-grid routine
    ''' that fills a record, which is then written to the array slot with the same index. A negative
    ''' result from that routine ends the whole method at once, leaving earlier slots already
    ''' rewritten, later slots with their old records and the Save button unchanged. Upload panels
    ''' save their settings first, and a nonzero result there stops before any row is read.
    ''' </summary>
    Private Sub ReloadAllGrids(ByVal sender As Object, ByVal e As EventArgs) 'Update all items in that page
        Dim rowIndex As Integer

        ' InfoGrid is emptied on every call, whichever panel is visible.
        Call InfoGrid.Rows.Clear()
        Call InfoGrid.ClearSelection()
        Core.AppState.SearchHits.Clear()
        If IoInPanel.Visible Then '_IOin_ item output
            Dim paramRow As Core.AppState.ParamRow = Nothing
            ' Only slots 0 to Rows.Count - 1 are rewritten; slots past the last grid row keep
            ' whatever they held before.
            For rowIndex = 0 To dtgsvparam.Rows.Count - 1
                If ValidateRowToRecord(rowIndex, paramRow) < 0 Then Exit Sub
                Core.AppState.IoInRows(rowIndex) = paramRow
            Next
            SaveButton.Enabled = True
            AddMenuItem.Enabled = True
        End If
        If DetailsPanel.Visible Then '_user_ output combo
            Dim rowData As Core.AppState.RowData = Nothing
            For rowIndex = 0 To dtgSetAdd.Rows.Count - 1
                If ValidateRow(rowIndex, rowData) < 0 Then Exit Sub
                Core.AppState.ScanRows(rowIndex) = rowData
            Next
            SaveButton.Enabled = True
            AddMenuItem.Enabled = True
            Call dtgSetAdd.ClearSelection()
        End If
        If UploadPanel.Visible And SqlPanel.Visible Then
            ' The visible panel's radio button is switched on before SaveSqlSettings runs.
            If SqlRadioButton.Checked = False Then SqlRadioButton.Checked = True
            ' Any nonzero result from the settings step stops the reload before rows are read.
            If SaveSqlSettings() <> 0 Then Exit Sub
            Dim sqlRecord As Core.AppState.GridRecord = Nothing
            For rowIndex = 0 To SqlGrid.Rows.Count - 1
                If ParseRowValue(rowIndex, sqlRecord, Nothing, 0) < 0 Then Exit Sub
                ' All four upload grids write into the same PLCAddr array, starting at index
                ' 0.
                Core.AppState.PLCAddr(rowIndex) = sqlRecord
            Next
            Call SqlGrid.ClearSelection()
            SaveButton.Enabled = True
            AddMenuItem.Enabled = True
            ' The first column's tooltip ends with the current row count, e.g. 12 for twelve rows.
            SqlGrid.Columns(0).ToolTipText = Resources.UiStrings.RowCountTooltip() & SqlGrid.RowCount
        End If
        If UploadPanel.Visible And MqttPanel.Visible Then
            If MqttRadioButton.Checked = False Then MqttRadioButton.Checked = True
            If SaveMqttSettings() <> 0 Then Exit Sub
            Dim mqttRecord As Core.AppState.GridRecord = Nothing
            For rowIndex = 0 To GetMqttGrid.Rows.Count - 1
                If ValidateRowInput(rowIndex, mqttRecord, Nothing, 0) < 0 Then Exit Sub
                Core.AppState.PLCAddr(rowIndex) = mqttRecord
            Next
            Call GetMqttGrid.ClearSelection()
            SaveButton.Enabled = True
            AddMenuItem.Enabled = True
            GetMqttGrid.Columns(0).ToolTipText = Resources.UiStrings.RowCountTooltip() & GetMqttGrid.RowCount
        End If
        If UploadPanel.Visible And CustomPanel.Visible Then
            If CustomRadioButton.Checked = False Then CustomRadioButton.Checked = True
            If ApplyConfiguration() <> 0 Then Exit Sub
            Dim customRecord As Core.AppState.GridRecord = Nothing
            For rowIndex = 0 To CustomGrid.Rows.Count - 1
                If ValidateDetailRow(rowIndex, customRecord, Nothing, 0) < 0 Then Exit Sub
                Core.AppState.PLCAddr(rowIndex) = customRecord
            Next
            Call CustomGrid.ClearSelection()
            SaveButton.Enabled = True
            AddMenuItem.Enabled = True
            CustomGrid.Columns(0).ToolTipText = Resources.UiStrings.RowCountTooltip() & CustomGrid.RowCount
        End If
        If UploadPanel.Visible And GetUrlPanel.Visible Then
            If GetUrlRadioButton.Checked = False Then GetUrlRadioButton.Checked = True
            If ValidateAndStoreSettings() <> 0 Then Exit Sub
            Dim urlRecord As Core.AppState.GridRecord = Nothing
            For rowIndex = 0 To GetUrlGrid.Rows.Count - 1
                If ReadGridRowIntoEntry(rowIndex, urlRecord, Nothing, 0) < 0 Then Exit Sub
                Core.AppState.PLCAddr(rowIndex) = urlRecord
            Next
            Call GetUrlGrid.ClearSelection()
            SaveButton.Enabled = True
            AddMenuItem.Enabled = True
            GetUrlGrid.Columns(0).ToolTipText = Resources.UiStrings.RowCountTooltip() & GetUrlGrid.RowCount
        End If

    End Sub

    ''' <summary>
    ''' Reads a key from the current row, asks for confirmation, then removes every row of the
    ''' visible upload grid whose key column holds the same number, and afterwards calls
    ''' RunValidation for that grid. Keys are compared as numbers through Val, so cells reading "3"
    ''' and "3.0" match. These blocks test only the sub-panel's Visible flag, not UploadPanel, and
    ''' they change neither the stored arrays nor the Save button.
    ''' </summary>
    Private Sub DeleteRowsByKey(ByVal sender As Object, ByVal e As EventArgs) 'Remove all items with that index
        Dim rowIndex As Integer, keyValue As Integer, i As Integer

        Core.AppState.SearchHits.Clear()
        If SqlPanel.Visible Then
            If SqlGrid.Rows.Count <= 0 Then Exit Sub
            If SqlGrid.CurrentRow.Index < 0 Then Exit Sub
            rowIndex = SqlGrid.CurrentRow.Index
            keyValue = CInt(Val(SqlGrid.Rows.Item(rowIndex).Cells(10).Value)) 'Col 10 is Idx
            ' MsgBoxStyle.OkCancel (1) Or AbortRetryIgnore (2) gives 3, the Yes/No/Cancel button
            ' set, so Yes can be chosen; No and Cancel both end the method.
            If MsgBox(Resources.UiStrings.DeleteIndexPrefix() & keyValue & Resources.UiStrings.DeleteIndexSuffix(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            ' The For bound is fixed when the loop starts, so the Exit For stops once deletions
            ' have shortened the grid, and stepping i back by one re-tests the row that slid into
            ' the removed row's place. Example: keys 3, 5, 3, 3 with key 3 leave only the row
            ' holding 5.
            For i = 0 To SqlGrid.Rows.Count - 1
                If i >= SqlGrid.Rows.Count Then Exit For
                If Val(SqlGrid.Rows.Item(i).Cells(9).Value) = keyValue Then 'Col 9 is Index
                    SqlGrid.Rows.RemoveAt(i)
                    i = i - 1
                End If
            Next
            Call RunValidation(Nothing, Nothing)
        End If
        If MqttPanel.Visible Then
            If GetMqttGrid.Rows.Count <= 0 Then Exit Sub
            If GetMqttGrid.CurrentRow.Index < 0 Then Exit Sub
            rowIndex = GetMqttGrid.CurrentRow.Index
            keyValue = CInt(Val(GetMqttGrid.Rows.Item(rowIndex).Cells(9).Value))
            If MsgBox(Resources.UiStrings.DeleteIndexPrefixAlt() & keyValue & Resources.UiStrings.DeleteIndexSuffix(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            For i = 0 To GetMqttGrid.Rows.Count - 1
                If i >= GetMqttGrid.Rows.Count Then Exit For
                If Val(GetMqttGrid.Rows.Item(i).Cells(9).Value) = keyValue Then 'Col 9 is Index
                    GetMqttGrid.Rows.RemoveAt(i)
                    i = i - 1
                End If
            Next
            Call RunValidation(Nothing, Nothing)
        End If
        If CustomPanel.Visible Then
            If CustomGrid.Rows.Count <= 0 Then Exit Sub
            If CustomGrid.CurrentRow.Index < 0 Then Exit Sub
            rowIndex = CustomGrid.CurrentRow.Index
            keyValue = CInt(Val(CustomGrid.Rows.Item(rowIndex).Cells(9).Value))
            If MsgBox(Resources.UiStrings.DeleteIndexPrefixAlt() & keyValue & Resources.UiStrings.DeleteIndexSuffix(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            For i = 0 To CustomGrid.Rows.Count - 1
                If i >= CustomGrid.Rows.Count Then Exit For
                If Val(CustomGrid.Rows.Item(i).Cells(9).Value) = keyValue Then 'Col 9 is Index
                    CustomGrid.Rows.RemoveAt(i)
                    i = i - 1
                End If
            Next
            Call RunValidation(Nothing, Nothing)
        End If
        If GetUrlPanel.Visible Then
            If GetUrlGrid.Rows.Count <= 0 Then Exit Sub
            If GetUrlGrid.CurrentRow.Index < 0 Then Exit Sub
            rowIndex = GetUrlGrid.CurrentRow.Index
            keyValue = CInt(Val(GetUrlGrid.Rows.Item(rowIndex).Cells(9).Value))
            If MsgBox(Resources.UiStrings.DeleteIndexPrefix() & keyValue & Resources.UiStrings.DeleteIndexSuffix(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            For i = 0 To GetUrlGrid.Rows.Count - 1
                If i >= GetUrlGrid.Rows.Count Then Exit For
                If Val(GetUrlGrid.Rows.Item(i).Cells(8).Value) = keyValue Then 'Col 8 is Index
                    GetUrlGrid.Rows.RemoveAt(i)
                    i = i - 1
                End If
            Next
            Call RunValidation(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, empties the visible grid and runs Array.Clear over its whole backing
    ''' array, setting every element to its default value. An empty grid ends the method at once, so
    ''' later panels are not examined; a declined prompt does the same in each block except the
    ''' last, which simply does nothing.
    ''' </summary>
    Private Sub ClearAllGrids(ByVal sender As Object, ByVal e As EventArgs)
        Core.AppState.SearchHits.Clear()

        If IoInPanel.Visible Then '_IOin_ item output
            If dtgsvparam.RowCount <= 0 Then Exit Sub
            ' The same Yes/No/Cancel button set as in DeleteRowsByKey; only Yes clears.
            If MsgBox(Resources.UiStrings.ClearAllMessage(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            dtgsvparam.Rows.Clear()
            ' Array.Clear spans the full array length, not just the slots that had grid rows.
            Call Array.Clear(Core.AppState.IoInRows, 0, Core.AppState.IoInRows.Length) : SaveButton.Enabled = True : AddMenuItem.Enabled = True
        End If
        If DetailsPanel.Visible Then '_user_ output combo
            If dtgSetAdd.RowCount <= 0 Then Exit Sub
            If MsgBox(Resources.UiStrings.ClearAllMessage(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            dtgSetAdd.Rows.Clear()
            Call Array.Clear(Core.AppState.ScanRows, 0, Core.AppState.ScanRows.Length) : SaveButton.Enabled = True : AddMenuItem.Enabled = True
        End If
        If UploadPanel.Visible And SqlPanel.Visible Then
            If SqlGrid.RowCount <= 0 Then Exit Sub
            If MsgBox(Resources.UiStrings.ClearAllMessage(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            ' PLCAddr is shared by all upload grids, so clearing any one of them empties the
            ' stored records for all of them.
            SqlGrid.Rows.Clear() : Call Array.Clear(Core.AppState.PLCAddr, 0, Core.AppState.PLCAddr.Length) : SaveButton.Enabled = True : AddMenuItem.Enabled = True
        End If
        If UploadPanel.Visible And MqttPanel.Visible Then
            If GetMqttGrid.RowCount <= 0 Then Exit Sub
            If MsgBox(Resources.UiStrings.ClearAllMessage(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            GetMqttGrid.Rows.Clear() : Call Array.Clear(Core.AppState.PLCAddr, 0, Core.AppState.PLCAddr.Length) : SaveButton.Enabled = True : AddMenuItem.Enabled = True
        End If
        If UploadPanel.Visible And CustomPanel.Visible Then
            If CustomGrid.RowCount <= 0 Then Exit Sub
            If MsgBox(Resources.UiStrings.ClearAllMessage(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) <> MsgBoxResult.Yes Then Exit Sub
            CustomGrid.Rows.Clear() : Call Array.Clear(Core.AppState.PLCAddr, 0, Core.AppState.PLCAddr.Length) : SaveButton.Enabled = True : AddMenuItem.Enabled = True
        End If
        If UploadPanel.Visible And GetUrlPanel.Visible Then
            If GetUrlGrid.RowCount <= 0 Then Exit Sub
            If MsgBox(Resources.UiStrings.ClearAllMessage(), MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Resources.UiStrings.ConfirmTitle()) = MsgBoxResult.Yes Then GetUrlGrid.Rows.Clear() : Call Array.Clear(Core.AppState.PLCAddr, 0, Core.AppState.PLCAddr.Length) : SaveButton.Enabled = True : AddMenuItem.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Copies one value down a column: the row comes from the first selected row, the column from
    ''' the current cell, and after confirmation that cell's value is assigned to the same column in
    ''' every other row. Because row and column come from different sources, the copied cell is the
    ''' selected row's cell in the current cell's column, even when the current cell lies on another
    ''' row. Only grid cells change; no array or Save button is touched and RunValidation is not
    ''' called.
    ''' </summary>
    Private Sub CopyCellToAllRows(ByVal sender As Object, ByVal e As EventArgs)
        Dim rowIndex As Integer = -1
        Dim colIndex As Integer = -1
        Dim i As Integer
        Dim header As String, cellText As String

        Core.AppState.SearchHits.Clear()
        If SqlPanel.Visible And SqlGrid.RowCount > 0 Then
            If SqlGrid.SelectedRows.Count <= 0 Then Exit Sub
            rowIndex = SqlGrid.SelectedRows.Item(0).Index
            colIndex = SqlGrid.CurrentCell.ColumnIndex
            ' Indices are bounds-checked before they index rows and columns.
            If rowIndex < 0 Or rowIndex > SqlGrid.RowCount - 1 Then Exit Sub
            If colIndex < 0 Or colIndex > SqlGrid.ColumnCount - 1 Then Exit Sub
            ' CStr is used only for the prompt text; the copy assigns the source cell's Value as
            ' it is, not its string form.
            header = SqlGrid.Columns(colIndex).HeaderText : cellText = CStr(SqlGrid.Rows(rowIndex).Cells(colIndex).Value)
            If MsgBox(Resources.UiStrings.CopyColumnPrefix() & header & Resources.UiStrings.CopyValueMiddle() & cellText & Resources.UiStrings.CopyToAllSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.CopyTitle()) <> MsgBoxResult.Yes Then Exit Sub
            For i = 0 To SqlGrid.RowCount - 1
                If i = rowIndex Then Continue For
                SqlGrid.Rows(i).Cells(colIndex).Value = SqlGrid.Rows(rowIndex).Cells(colIndex).Value
            Next
        End If
        ' Each later block runs too when its panel is visible and its grid has rows; a missing
        ' selection in any block ends the method before later panels.
        If MqttPanel.Visible And GetMqttGrid.RowCount > 0 Then
            If GetMqttGrid.SelectedRows.Count <= 0 Then Exit Sub
            rowIndex = GetMqttGrid.SelectedRows.Item(0).Index
            colIndex = GetMqttGrid.CurrentCell.ColumnIndex
            If rowIndex < 0 Or rowIndex > GetMqttGrid.RowCount - 1 Then Exit Sub
            If colIndex < 0 Or colIndex > GetMqttGrid.ColumnCount - 1 Then Exit Sub
            header = GetMqttGrid.Columns(colIndex).HeaderText : cellText = CStr(GetMqttGrid.Rows(rowIndex).Cells(colIndex).Value)
            If MsgBox(Resources.UiStrings.CopyColumnPrefix() & header & Resources.UiStrings.CopyValueMiddle() & cellText & Resources.UiStrings.CopyToAllSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.CopyTitle()) <> MsgBoxResult.Yes Then Exit Sub
            For i = 0 To GetMqttGrid.RowCount - 1
                If i = rowIndex Then Continue For
                GetMqttGrid.Rows(i).Cells(colIndex).Value = GetMqttGrid.Rows(rowIndex).Cells(colIndex).Value
            Next
        End If
        If CustomPanel.Visible And CustomGrid.RowCount > 0 Then
            If CustomGrid.SelectedRows.Count <= 0 Then Exit Sub
            rowIndex = CustomGrid.SelectedRows.Item(0).Index
            colIndex = CustomGrid.CurrentCell.ColumnIndex
            If rowIndex < 0 Or rowIndex > CustomGrid.RowCount - 1 Then Exit Sub
            If colIndex < 0 Or colIndex > CustomGrid.ColumnCount - 1 Then Exit Sub
            header = CustomGrid.Columns(colIndex).HeaderText : cellText = CStr(CustomGrid.Rows(rowIndex).Cells(colIndex).Value)
            If MsgBox(Resources.UiStrings.CopyColumnPrefix() & header & Resources.UiStrings.CopyValueMiddle() & cellText & Resources.UiStrings.CopyToAllSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.CopyTitle()) <> MsgBoxResult.Yes Then Exit Sub
            For i = 0 To CustomGrid.RowCount - 1
                If i = rowIndex Then Continue For
                CustomGrid.Rows(i).Cells(colIndex).Value = CustomGrid.Rows(rowIndex).Cells(colIndex).Value
            Next
        End If
        If GetUrlPanel.Visible And GetUrlGrid.RowCount > 0 Then
            If GetUrlGrid.SelectedRows.Count <= 0 Then Exit Sub
            rowIndex = GetUrlGrid.SelectedRows.Item(0).Index
            colIndex = GetUrlGrid.CurrentCell.ColumnIndex
            If rowIndex < 0 Or rowIndex > GetUrlGrid.RowCount - 1 Then Exit Sub
            If colIndex < 0 Or colIndex > GetUrlGrid.ColumnCount - 1 Then Exit Sub
            header = GetUrlGrid.Columns(colIndex).HeaderText : cellText = CStr(GetUrlGrid.Rows(rowIndex).Cells(colIndex).Value)
            If MsgBox(Resources.UiStrings.CopyColumnPrefix() & header & Resources.UiStrings.CopyValueMiddle() & cellText & Resources.UiStrings.CopyToAllSuffix(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Resources.UiStrings.CopyTitle()) <> MsgBoxResult.Yes Then Exit Sub
            For i = 0 To GetUrlGrid.RowCount - 1
                If i = rowIndex Then Continue For
                GetUrlGrid.Rows(i).Cells(colIndex).Value = GetUrlGrid.Rows(rowIndex).Cells(colIndex).Value
            Next
        End If
    End Sub

End Class
End Namespace
