' Turns parameter records into display text, fills the dtgSetAdd grid from ScanRows, switches
' which main panel is visible, and expands or collapses row groups in dtgparmodel when their
' column 2 value changes. FormatRecordText builds a prefix from bytes packed into a record's Code
' and strips each emitted token from the record's own text. PopulateGrid rebuilds either every row
' or a pair of rows, replacing combo cells on each refresh. Each Show*Panel method first checks
' mainSplit.Enabled and then shows one panel while hiding the others. HandleCellContentClick
' caches two model values and then calls RefreshRowGroup, which sets row visibility from the
' selected state and the Groups table.
Option Explicit On

Imports Core.AppState
Imports Core.Catalog
Imports Core.FormTemplates
Imports Resources.UiStrings


Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------
    Private Function FormatRecordText(ByVal record As GridRecord, ByVal reference As Object) As String
        '按参数类型读取显示值
        Dim result As String = EmptyText()
        ' Collects one prefix token at a time, so that token can be removed from .Text after it
        ' has been appended to result.
        Dim token As String = EmptyText()
        ' Holds either the high byte (Code \ 256) or the low byte (Code Mod 256) of .Code,
        ' depending on the branch.
        Dim code As Integer = 0          '参数
        ' Tens digit of the low byte in the Kind 6 branch; it is shown as a group number.
        Dim address As Integer = 0       '地址

        With record
            ' Kinds 0 and 6 never get the 200/201 labels. Example: Code 51300 gives 51300 \ 256 =
            ' 200, so Code200Label is prepended and removed from the text so it does not appear
            ' twice.
            If .Kind <> 0 And .Kind <> 6 Then
                code = .Code \ 256
                If code = 200 Then
                    token = Code200Label()
                    result &= token & ItemSeparator()
                    .Text = Replace(.Text, token, EmptyText())
                End If
            End If

            ' Same high-byte test as above for 201. It is a separate If, so the two labels cannot
            ' both apply, because the high byte holds only one value.
            If .Kind <> 0 And .Kind <> 6 Then
                code = .Code \ 256
                If code = 201 Then
                    token = Code201Label()
                    result &= token & ItemSeparator()
                    .Text = Replace(.Text, token, EmptyText())
                End If
            End If

            ' Kind 7 is also excluded here. High bytes 1, 10 and 11 become a numbered mode label.
            ' Example: Code 2560 gives high byte 10, so the label carries 10.
            If .Kind <> 0 And .Kind <> 6 And .Kind <> 7 Then
                code = .Code \ 256
                If code = 1 Or code = 10 Or code = 11 Then
                    token = ModeLabelPrefix() & Format(code, IntegerFormat()) & ModeLabelSuffix()
                    result &= token & ItemSeparator()
                    .Text = Replace(.Text, token, EmptyText())
                End If
            End If

            ' For Kind 6 the low byte packs two digits. Example: low byte 23 gives group 2 and
            ' sub-address 3, so the sub-address text is appended first and the group text after
            ' it.
            If .Kind = 6 Then
                code = .Code Mod 256
                ' And binds tighter than Or, so this reads: code <> Val(reference) Or (ViewMode =
                ' 3 And code > 0).
                If code <> Val(reference) Or ViewMode = 3 And code > 0 Then
                    address = code \ 10
                    code = code Mod 10
                    ' Only sub-addresses 1 to 6 and groups 1 to 3 are shown, and neither is shown
                    ' when AddrType is 101. Larger tens digits (up to 25 from a byte) are silently
                    ' dropped.
                    If .AddrType <> 101 And code > 0 And code <= 6 Then
                        result &= SubAddressPrefix() & Format(code, DigitFormat()) & ClosingSuffix()
                    End If
                    If .AddrType <> 101 And address > 0 And address <= 3 Then
                        result &= GroupPrefix() & Format(address, DigitFormat()) & ClosingSuffix()
                    End If
                End If
                ' A host tag comes from the high byte unless it equals the low byte of
                ' LocalLinkCode, so the local link is never labelled.
                code = .Code \ 256
                If code > 0 And code <> LocalLinkCode Mod 256 Then
                    token = HostPrefix() & code.ToString & HostSuffix()
                    result &= token
                    .Text = Replace(.Text, token, EmptyText())
                End If
            End If

            ' For Kind 7 the low byte is a slave number from 1 to 9. The high byte is clamped to 1
            ' to 64 and only tagged when above 1. Example: Code 773 gives slave 5 (773 Mod 256)
            ' and host 3 (773 \ 256).
            If .Kind = 7 Then
                code = .Code Mod 256
                If code > 0 And code <= 9 Then
                    result &= SlavePrefix() & Format(code, DigitFormat()) & ClosingSuffix()
                End If
                code = .Code \ 256
                If code < 1 Then code = 1
                If code > 64 Then code = 64
                If code > 1 Then
                    token = HostPrefix() & code.ToString & HostSuffix()
                    result &= token
                    .Text = Replace(.Text, token, EmptyText())
                End If
            End If
        End With

        ' Fallback only for DeviceType 19 when no earlier branch produced a prefix. Level becomes
        ' a power of ten, for example Level 3 gives "1000".
        If DeviceType = 19 And result = EmptyText() And record.Level > 0 And record.Kind > 0 And record.Kind <> 6 Then
            token = PowerPrefix() & (10 ^ record.Level).ToString & HostSuffix()
            result &= token
            record.Text = Replace(record.Text, token, EmptyText())
        End If

        ' The prefixes come first, followed by the remaining text with its line-break tokens
        ' swapped for the replacement string.
        Return result & Replace(record.Text, LineBreakToken(), LineBreakReplacement())
    End Function

    '------------------------------------------------------------------------------
    Private Function PopulateGrid(Optional ByVal startIndex As Integer = -1) As Integer
        '将定义结构内的信息刷新到主面板
        Dim index As Integer            '循环变量
        ' First and last ScanRows index to redraw; see the startIndex branch below.
        Dim firstRow As Integer         '起始值
        Dim lastRow As Integer          '终止值
        Dim keyword As String           '暂定字符串
        ' Holds the texts of cells 1 and 3 for the extended-keyword test in cell 5. It is reused
        ' across rows.
        Dim cellTexts(1) As String
        Dim numberValue As Integer = 0
        Dim typeNames As List(Of String)
        typeNames = New List(Of String)
        ' Empty display names are skipped, so the combo list can be shorter than gCfgChannel
        ' and positions differ. Cell 1 is therefore set by name, not by position.
        For index = 0 To UBound(gCfgChannel)
            If gCfgChannel(index).Name <> EmptyText() Then typeNames.Add(gCfgChannel(index).Name)
        Next

        ' A negative startIndex means a full rebuild that clears the grid. Otherwise only
        ' startIndex and the row after it are redrawn, for example startIndex 4 redraws rows 4 and
        ' 5.
        If startIndex < 0 Then
            firstRow = 0
            lastRow = ScanRows.Count - 1
            dtgSetAdd.Rows.Clear()
        Else
            firstRow = startIndex
            lastRow = startIndex + 1
        End If

        For index = firstRow To lastRow
            ' The first ScanRows entry with Number <= 0 ends the list, so later entries are not
            ' drawn.
            If ScanRows(index).Number <= 0 Then Exit For
            ' Adds one grid row when the index reaches the current row count, so during a full
            ' rebuild the grid grows in step with index.
            If index >= dtgSetAdd.Rows.Count Then dtgSetAdd.Rows.Add(1)

            ' The white background resets any earlier highlight. The header on the next line
            ' numbers offset rows as index \ 2 + 1, so indexes 4 and 5 both show 3; other rows get
            ' a fixed localized label.
            dtgSetAdd.Rows(index).DefaultCellStyle.BackColor = Color.White

            'Header
            If ScanRows(index).OffsetFlag > 0 Then dtgSetAdd.Rows(index).HeaderCell.Value = Format(index \ 2 + 1, IntegerFormat()) & Core.TextHelper.Localize(RowLabelText(), RowLabelAltText()) Else dtgSetAdd.Rows(index).HeaderCell.Value = Core.TextHelper.Localize(HeaderLabelText(), HeaderLabelAltText())
            dtgSetAdd.Rows(index).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight

            'Cells 0
            dtgSetAdd.Rows(index).Cells(0).Value = ScanRows(index).Number.ToString

            'Cells 1
            Dim typeCell As New DataGridViewComboBoxCell
            ' A new combo cell is created on every refresh and replaces the old one, so its item
            ' list always matches typeNames.
            With typeCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Items.AddRange(typeNames.ToArray)

                ' Set by name from the full gCfgChannel table, because typeNames omits empty names
                ' and its positions do not line up with TypeIndex.
                .Value = gCfgChannel(ScanRows(index).TypeIndex).Name
            End With
            dtgSetAdd.Rows(index).Cells(1) = typeCell

            'Cells 2 'name
            If ScanRows(index).NameIndex <= 0 Then ScanRows(index).NameIndex = 1
            ' NameIndex was raised to at least 1 just above, and that change is written back into
            ' ScanRows.
            Dim nameCell As New DataGridViewComboBoxCell
            With nameCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Items.AddRange(NameOptions)

                .Value = Localize(ScanRows(index).NameIndex)
            End With
            dtgSetAdd.Rows(index).Cells(2) = nameCell

            'Cells 3 'type
            Dim subTypeCell As New DataGridViewComboBoxCell
            With subTypeCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy
                .Style.Alignment = DataGridViewContentAlignment.MiddleLeft

                ' NameIndex up to MaxEntryNameIndex selects the TypeLabels list, and a higher
                ' NameIndex selects OptionLabels. The same threshold decides whether cells 10 and
                ' 11 are filled.
                .Items.Clear()
                If ScanRows(index).NameIndex <= MaxEntryNameIndex Then
                    ' The label list for this TypeIndex is rebuilt for the current ProtocolVersion
                    ' before it is read on the next line.
                    Call PopulateTypeLabels(ProtocolVersion, ScanRows(index).TypeIndex)
                    .Items.AddRange(TypeLabels(ScanRows(index).TypeIndex).ToArray)

                    ' SubTypeIndex is a zero-based position. When it is beyond the list, the cell
                    ' keeps no value rather than failing.
                    If Val(ScanRows(index).SubTypeIndex) < TypeLabels(ScanRows(index).TypeIndex).Count Then
                        .Value = .Items(ScanRows(index).SubTypeIndex)
                    End If
                Else
                    Call PopulateOptionLabels(ProtocolVersion, ScanRows(index).TypeIndex)
                    .Items.AddRange(OptionLabels(ScanRows(index).TypeIndex).ToArray)

                    If Val(ScanRows(index).SubTypeIndex) < OptionLabels(ScanRows(index).TypeIndex).Count Then
                        .Value = .Items(ScanRows(index).SubTypeIndex)
                    End If
                End If
            End With
            dtgSetAdd.Rows(index).Cells(3) = subTypeCell

            'Cells 4 'c/d/s
            dtgSetAdd.Rows(index).Cells(4).Value = ScanRows(index).Channel.ToString

            'Cells 5 'paramter
            Dim paramCell As New DataGridViewComboBoxCell
            With paramCell
                .FlatStyle = FlatStyle.Popup
                .Style.ForeColor = Color.Navy

                .Items.Clear()
                ' With SubTypeIndex 0 the parameter cell offers only the None text.
                If ScanRows(index).SubTypeIndex > 0 Then
                    keyword = Core.TextHelper.Localize(ExtendedKeyText(), ExtendedKeyAltText())
                    ' Reads back the cells 1 and 3 just built for this row, so those cells must be
                    ' assigned before this block. If cell 1 has no value, cellTexts(0) keeps the
                    ' previous row's text.
                    If Not IsNothing(dtgSetAdd.Rows(index).Cells(1).Value) Then cellTexts(0) = dtgSetAdd.Rows(index).Cells(1).Value.ToString
                    If Not IsNothing(dtgSetAdd.Rows(index).Cells(3).Value) Then cellTexts(1) = dtgSetAdd.Rows(index).Cells(3).Value.ToString Else cellTexts(1) = EmptyText()
                    ' When the extended keyword appears in either the type or the subtype text,
                    ' the strWrdFunc list is offered; otherwise strWrdNone is used.
                    If InStr(cellTexts(0), keyword) > 0 Or InStr(cellTexts(1), keyword) > 0 Then
                        .Items.AddRange(gCfgWrdFunc(ScanRows(index).TypeIndex).strWrdFunc)
                        ' ParamIndex is one-based, so ParamIndex 3 selects Items(2). A value of 0
                        ' or one beyond the list falls back to the first item.
                        If ScanRows(index).ParamIndex <= gCfgWrdFunc(ScanRows(index).TypeIndex).strWrdFunc.Count And ScanRows(index).ParamIndex > 0 Then
                            .Value = .Items(ScanRows(index).ParamIndex - 1)
                        Else
                            .Value = .Items(0)
                        End If
                    Else
                        .Items.AddRange(gCfgWrdFunc(ScanRows(index).TypeIndex).strWrdNone)
                        If ScanRows(index).ParamIndex <= gCfgWrdFunc(ScanRows(index).TypeIndex).strWrdNone.Count And ScanRows(index).ParamIndex > 0 Then
                            .Value = .Items(ScanRows(index).ParamIndex - 1)
                        Else
                            .Value = .Items(0)
                        End If
                    End If
                Else
                    .Items.Add(NoneText())
                    .Value = NoneText()
                End If
            End With
            dtgSetAdd.Rows(index).Cells(5) = paramCell

            'Cells 6 and 7 'Block
            If ScanRows(index).TypeIndex > 0 Then
                ' Only this TypeIndex/SubTypeIndex/ParamIndex combination converts BlockStart to a
                ' number and formats it with IdFormat. Every other row shows the stored text
                ' unchanged.
                If ScanRows(index).TypeIndex = 12 And ScanRows(index).SubTypeIndex = 2 And ScanRows(index).ParamIndex = 7 Then
                    numberValue = Val(ScanRows(index).BlockStart)
                    dtgSetAdd.Rows(index).Cells(6).Value = numberValue.ToString(IdFormat())
                Else
                    dtgSetAdd.Rows(index).Cells(6).Value = ScanRows(index).BlockStart
                End If
                ' BlockEnd uses a different combination (SubTypeIndex 1, ParamIndex 6) for the
                ' same IdFormat conversion.
                If ScanRows(index).TypeIndex = 12 And ScanRows(index).SubTypeIndex = 1 And ScanRows(index).ParamIndex = 6 Then
                    numberValue = Val(ScanRows(index).BlockEnd)
                    dtgSetAdd.Rows(index).Cells(7).Value = numberValue.ToString(IdFormat())
                Else
                    dtgSetAdd.Rows(index).Cells(7).Value = ScanRows(index).BlockEnd
                End If
            Else
                ' Rows with TypeIndex 0 show empty block cells.
                dtgSetAdd.Rows(index).Cells(6).Value = EmptyText()
                dtgSetAdd.Rows(index).Cells(7).Value = EmptyText()
            End If

            'Cells 8 and 9 'offset
            If ScanRows(index).OffsetFlag > 0 Then
                ' The offset cells can be edited only on rows with OffsetFlag set. Otherwise they
                ' are blanked and locked.
                dtgSetAdd.Rows(index).Cells(8).ReadOnly = False
                dtgSetAdd.Rows(index).Cells(9).ReadOnly = False
                dtgSetAdd.Rows(index).Cells(8).Value = ScanRows(index).Offset
                dtgSetAdd.Rows(index).Cells(9).Value = ScanRows(index).OffsetLength.ToString
            Else
                dtgSetAdd.Rows(index).Cells(8).ReadOnly = True
                dtgSetAdd.Rows(index).Cells(9).ReadOnly = True
                dtgSetAdd.Rows(index).Cells(8).Value = EmptyText()
                dtgSetAdd.Rows(index).Cells(9).Value = EmptyText()
            End If

            'Cells 10 and 11 'enter address and type
            If ScanRows(index).NameIndex <= MaxEntryNameIndex Then
                ' The entry address and entry type apply only to the TypeLabels side of the
                ' NameIndex threshold.
                dtgSetAdd.Rows(index).Cells(10).Value = ScanRows(index).EntryAddress
                dtgSetAdd.Rows(index).Cells(11).Value = ScanRows(index).EntryType.ToString
            Else
                dtgSetAdd.Rows(index).Cells(10).Value = EmptyText()
                dtgSetAdd.Rows(index).Cells(11).Value = EmptyText()
            End If

            'Cells 12 'disp
            dtgSetAdd.Rows(index).Cells(12).Value = ScanRows(index).DisplayFlag.ToString

            'Cells 13 and 14 'Value High Low
            If ScanRows(index).TypeIndex <> 4 Or ScanRows(index).SubTypeIndex <> 1 Then
                ' Every row except TypeIndex 4 with SubTypeIndex 1 shows the high and low values
                ' as plain integers.
                dtgSetAdd.Rows(index).Cells(13).Value = ScanRows(index).HighValue.ToString
                dtgSetAdd.Rows(index).Cells(14).Value = ScanRows(index).LowValue.ToString
            Else
                ' Splits the value at the hundreds place into two parts, each rendered with
                ' TwoDigitFormat. Example: 930 splits into 9 and 30.
                dtgSetAdd.Rows(index).Cells(13).Value = (ScanRows(index).HighValue \ 100).ToString(TwoDigitFormat()) & (ScanRows(index).HighValue Mod 100).ToString(TwoDigitFormat())
                dtgSetAdd.Rows(index).Cells(14).Value = (ScanRows(index).LowValue \ 100).ToString(TwoDigitFormat()) & (ScanRows(index).LowValue Mod 100).ToString(TwoDigitFormat())
            End If

            'Cells 15 'comment
            If IsNothing(ScanRows(index).Comment) Then ScanRows(index).Comment = EmptyText()
            ' A Nothing comment was stored back as empty text just above, so ToString cannot fail.
            ' The two leading spaces indent the text in the cell.
            dtgSetAdd.Rows(index).Cells(15).Value = Space(2) & ScanRows(index).Comment.ToString
            dtgSetAdd.Rows(index).Cells(15).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
        Next

        ' Clears the selection so that no row appears selected after the refresh.
        dtgSetAdd.ClearSelection()

        ' The return value is 0 on every path.
        Return 0
    End Function

    '------------------------------------------------------------------------------
    Private Sub OnHomeClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Passes Nothing because ShowHomePanel does not use sender or e.
        Call ShowHomePanel(Nothing, Nothing)
    End Sub

    '------------------------------------------------------------------------------
    Private Sub ShowHomePanel(ByVal sender As Object, ByVal e As EventArgs)
        '点击菜单
        If Not mainSplit.Enabled Then
            ' While mainSplit is disabled, panel switching is refused and the current panel
            ' stays visible.
            MsgBox(NavigationBlockedMessage(), MsgBoxStyle.Exclamation, AppTitle())
            Exit Sub
        End If

        ' The move buttons, separator and CSV menu items are shown only by ShowOverviewPanel.
        ' Every other panel switch hides them.
        MoveUpButton.Visible = False
        MoveDownButton.Visible = False
        MoveToolSeparator.Visible = False
        ExportCsvMenuItem.Enabled = False
        ImportCsvMenuItem.Enabled = False
        HomePanel.Visible = True

        UploadPanel.Visible = False
        EditPanel.Visible = False
        ReportPanel.Visible = False
        IoInPanel.Visible = False
        DetailsPanel.Visible = False
        ' Clears the info grid so that hints from the previous panel do not remain.
        InfoGrid.Rows.Clear()
    End Sub

    '------------------------------------------------------------------------------
    Private Sub OnEditClick(ByVal sender As Object, ByVal e As EventArgs)
        Call ShowEditPanel(Nothing, Nothing)
    End Sub

    '------------------------------------------------------------------------------
    Private Sub ShowEditPanel(ByVal sender As Object, ByVal e As EventArgs)
        '点击菜单
        If Not mainSplit.Enabled Then
            ' Same guard as the home panel: while mainSplit is disabled, the panel does not
            ' change.
            MsgBox(NavigationBlockedMessage(), MsgBoxStyle.Exclamation, AppTitle())
            Exit Sub
        End If

        MoveUpButton.Visible = False
        MoveDownButton.Visible = False
        MoveToolSeparator.Visible = False
        ExportCsvMenuItem.Enabled = False
        ImportCsvMenuItem.Enabled = False
        EditPanel.Visible = True

        UploadPanel.Visible = False
        HomePanel.Visible = False
        ReportPanel.Visible = False
        IoInPanel.Visible = False
        DetailsPanel.Visible = False
        InfoGrid.Rows.Clear()
        ' Clears any selection the edit grid kept from an earlier visit.
        dtgparmodel.ClearSelection()
    End Sub

    '------------------------------------------------------------------------------
    Private Sub OnReportClick(ByVal sender As Object, ByVal e As EventArgs)
        Call ShowReportPanel(Nothing, Nothing)
    End Sub

    '------------------------------------------------------------------------------
    Private Sub ShowReportPanel(ByVal sender As Object, ByVal e As EventArgs)
        '点击菜单
        If Not mainSplit.Enabled Then
            MsgBox(NavigationBlockedMessage(), MsgBoxStyle.Exclamation, AppTitle())
            Exit Sub
        End If

        MoveUpButton.Visible = False
        MoveDownButton.Visible = False
        MoveToolSeparator.Visible = False
        ExportCsvMenuItem.Enabled = False
        ImportCsvMenuItem.Enabled = False
        ReportPanel.Visible = True

        UploadPanel.Visible = False
        HomePanel.Visible = False
        EditPanel.Visible = False
        IoInPanel.Visible = False
        DetailsPanel.Visible = False
        InfoGrid.Rows.Clear()
        ' Clears the report grid's selection so the panel opens with nothing selected.
        dtgpartamodel.ClearSelection()
    End Sub

    '------------------------------------------------------------------------------
    Private Sub OnSummaryClick(ByVal sender As Object, ByVal e As EventArgs)
        Call ShowSummaryPanel(Nothing, Nothing)
    End Sub

    '------------------------------------------------------------------------------
    Private Sub ShowSummaryPanel(ByVal sender As Object, ByVal e As EventArgs)
        '点击菜单
        If Not IoInPanel.Visible Then
            ' The outer test makes a click do nothing while this panel is already visible, so
            ' ResolveTypeFlag is not run again.
            If Not mainSplit.Enabled Then
                MsgBox(NavigationBlockedMessage(), MsgBoxStyle.Exclamation, AppTitle())
                Exit Sub
            End If

            ' This commits a pending dtgparmodel edit before ResolveTypeFlag runs and before the edit
            ' panel is hidden below.
            If EditPanel.Visible Then dtgparmodel.EndEdit()

            ' Runs after the pending edit is committed, so it works from the latest dtgparmodel
            ' values.
            Call ResolveTypeFlag()

            MoveUpButton.Visible = False
            MoveDownButton.Visible = False
            MoveToolSeparator.Visible = False
            ExportCsvMenuItem.Enabled = False
            ImportCsvMenuItem.Enabled = False
            ' Unlike the home, edit and report switches, this path also clears the dtgsvparam
            ' selection after InfoGrid is cleared.
            IoInPanel.Visible = True

            UploadPanel.Visible = False
            HomePanel.Visible = False
            EditPanel.Visible = False
            ReportPanel.Visible = False
            DetailsPanel.Visible = False
            InfoGrid.Rows.Clear()
            dtgsvparam.ClearSelection()
        End If
    End Sub

    '------------------------------------------------------------------------------
    Private Sub OnDetailsClick(ByVal sender As Object, ByVal e As EventArgs)
        Call ShowDetailsPanel(Nothing, Nothing)
    End Sub

    '------------------------------------------------------------------------------
    Private Sub ShowDetailsPanel(ByVal sender As Object, ByVal e As EventArgs)
        '点击菜单
        If Not DetailsPanel.Visible Then
            ' A click does nothing while the details panel is already showing. Otherwise the usual
            ' mainSplit guard applies.
            If Not mainSplit.Enabled Then
                MsgBox(NavigationBlockedMessage(), MsgBoxStyle.Exclamation, AppTitle())
                Exit Sub
            End If

            MoveUpButton.Visible = False
            MoveDownButton.Visible = False
            MoveToolSeparator.Visible = False
            ExportCsvMenuItem.Enabled = False
            ImportCsvMenuItem.Enabled = False
            DetailsPanel.Visible = True

            UploadPanel.Visible = False
            IoInPanel.Visible = False
            HomePanel.Visible = False
            EditPanel.Visible = False
            ReportPanel.Visible = False
            ' InfoGrid is cleared here only when the grid is empty, and then a hint is shown. With
            ' rows present, the earlier info text stays.
            dtgSetAdd.ClearSelection()

            If dtgSetAdd.Rows.Count <= 0 Then
                InfoGrid.Rows.Clear()
                Call AddInfor(0, 0, DetailsHint())
            End If
        End If
    End Sub

    '------------------------------------------------------------------------------
    Private Sub OnOverviewClick(ByVal sender As Object, ByVal e As EventArgs)
        Call ShowOverviewPanel(Nothing, Nothing)
    End Sub

    '------------------------------------------------------------------------------
    Private Sub ShowOverviewPanel(ByVal sender As Object, ByVal e As EventArgs)
        '点击菜单
        If Not UploadPanel.Visible Then
            ' Same guard as the summary panel: a click while this panel is visible does nothing.
            If Not mainSplit.Enabled Then
                MsgBox(NavigationBlockedMessage(), MsgBoxStyle.Exclamation, AppTitle())
                Exit Sub
            End If

            ' Commits a pending edit-panel edit before ResolveTypeFlag reads the data, as
            ' ShowSummaryPanel does.
            If EditPanel.Visible Then dtgparmodel.EndEdit()

            Call ResolveTypeFlag()

            ' This is the only panel switch that shows the row-move controls and enables CSV
            ' import and export.
            MoveUpButton.Visible = True
            MoveDownButton.Visible = True
            MoveToolSeparator.Visible = True
            ExportCsvMenuItem.Enabled = True
            ImportCsvMenuItem.Enabled = True
            UploadPanel.Visible = True

            DetailsPanel.Visible = False
            IoInPanel.Visible = False
            HomePanel.Visible = False
            EditPanel.Visible = False
            ReportPanel.Visible = False

            ' ViewMode picks one of five sub-views. Mode 0 never adds a hint, and a ViewMode
            ' outside 0 to 4 shows no sub-view.
            If ViewMode = 0 Then Call ShowGeneralView(Nothing, Nothing)
            If ViewMode = 1 Then
                Call ShowDeviceView(Nothing, Nothing)
                ' In a single-line If, both statements after Then run only when the condition is
                ' true, so the info grid is cleared only when the hint is added.
                If CustomGrid.Rows.Count <= 0 Then InfoGrid.Rows.Clear() : Call AddInfor(0, 0, OverviewHint())
            End If

            If ViewMode = 2 Then
                Call ShowMqttView(Nothing, Nothing)
                If MqttGrid.Rows.Count <= 0 Then InfoGrid.Rows.Clear() : Call AddInfor(0, 0, OverviewHint())
            End If

            If ViewMode = 3 Then
                Call ShowSqlView(Nothing, Nothing)
                If SqlGrid.Rows.Count <= 0 Then InfoGrid.Rows.Clear() : Call AddInfor(0, 0, OverviewHint())
            End If

            If ViewMode = 4 Then
                Call ShowUrlView(Nothing, Nothing)
                If UrlGrid.Rows.Count <= 0 Then InfoGrid.Rows.Clear() : Call AddInfor(0, 0, OverviewHint())
            End If

            ' Runs after the sub-view is drawn, so no dtgSetAdd row is left selected.
            dtgSetAdd.ClearSelection()
        End If
    End Sub

    '------------------------------------------------------------------------------
    Private Sub ValidateCellEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        ' Takes the position from the grid's current cell rather than from e.
        Dim rowIndex As Integer = dtgparmodel.CurrentRow.Index
        Dim columnIndex As Integer = dtgparmodel.CurrentCell.ColumnIndex

        InfoGrid.ClearSelection()
        ' Only column 2 edits on rows within the grid are considered.
        If Not (rowIndex < 0 Or rowIndex >= dtgparmodel.Rows.Count) Then
            If columnIndex = 2 Then
                ' The hint depends on the row's type text in column 1. If both keywords match,
                ' TypeB's info replaces TypeA's, because the grid is cleared again.
                If InStr(dtgparmodel.Rows(rowIndex).Cells(1).Value.ToString, TypeKeywordA()) <> 0 Then
                    InfoGrid.Rows.Clear()
                    Call AddInfor(1, 0, TypeAInfo)
                End If
                If InStr(dtgparmodel.Rows(rowIndex).Cells(1).Value.ToString, TypeKeywordB()) <> 0 Then
                    InfoGrid.Rows.Clear()
                    Call AddInfor(1, 0, TypeBInfo)
                End If
            End If
        End If
    End Sub

    '------------------------------------------------------------------------------
    Private Sub HandleCellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim rowIndex As Integer
        Dim columnIndex As Integer

        ' Rows 2 and 19 must exist. A Nothing value is stored back as empty text so that ToString
        ' and Trim do not fail, and both values are cached again on every click.
        If IsNothing(dtgparmodel.Rows(2).Cells(2).Value) Then dtgparmodel.Rows(2).Cells(2).Value = EmptyText()
        ModelRow2Value = Trim(dtgparmodel.Rows(2).Cells(2).Value.ToString)

        If IsNothing(dtgparmodel.Rows(19).Cells(2).Value) Then dtgparmodel.Rows(19).Cells(2).Value = EmptyText()
        ModelRow19Value = Trim(dtgparmodel.Rows(19).Cells(2).Value.ToString)

        ' Like ValidateCellEdit, this reads the current cell rather than e.
        rowIndex = dtgparmodel.CurrentRow.Index
        columnIndex = dtgparmodel.CurrentCell.ColumnIndex

        If Not (rowIndex < 0 Or rowIndex >= dtgparmodel.Rows.Count) Then
            If columnIndex = 2 Then
                ' Only clicks in column 2 change row visibility.
                RefreshRowGroup(rowIndex)
            End If
        End If
    End Sub

    '------------------------------------------------------------------------------
    Private Sub RefreshRowGroup(ByVal rowIndex As Integer)
        ' Column 1 text decides whether the row is a group header for the current GroupMode.
        Dim typeText As String = dtgparmodel.Rows(rowIndex).Cells(1).Value.ToString
        ' GroupMode 0 needs keyword A or B and GroupMode 1 needs C, D or E. A row without them
        ' jumps to under01 and nothing changes; other GroupMode values pass straight through.
        If GroupMode = 0 And InStr(typeText, GroupKeywordA()) = 0 And InStr(typeText, GroupKeywordB()) = 0 Then GoTo under01
        If GroupMode = 1 And InStr(typeText, GroupKeywordC()) = 0 And InStr(typeText, GroupKeywordD()) = 0 And InStr(typeText, GroupKeywordE()) = 0 Then GoTo under01

        If rowIndex < 0 Then Exit Sub

        Dim row As Integer
        ' Groups are blocks of GroupSize rows, and Entries(row Mod GroupSize) gives each member's
        ' default visibility. If GroupSize were 20, header row 40 would be group 2, covering rows
        ' 41 to 59 and entries 1 to 19.
        Dim groupIndex As Integer = rowIndex \ GroupSize
        Dim showAll As String = Core.TextHelper.Localize(ShowAllText(), ShowAllAltText())
        Dim selection As String = Trim(dtgparmodel.Rows(rowIndex).Cells(2).Value.ToString)

        ' The first state collapses the group: it hides every member row and sets the collapsed
        ' tree icon.
        If selection = GroupStates(0) Then
            For row = rowIndex + 1 To rowIndex + GroupSize - 1
                dtgparmodel.Rows(row).Visible = False
            Next
            dtgparmodel.Rows(rowIndex).Cells(0).Value = imgTreeRight.Image
        ElseIf selection = GroupStates(1) Then
            dtgparmodel.Rows(rowIndex).Cells(0).Value = imgTreeMinus.Image
            For row = rowIndex + 1 To rowIndex + GroupSize - 1
                dtgparmodel.Rows(row).Visible = Groups(groupIndex).Entries(row Mod GroupSize).Visible
            Next
            dtgparmodel.Rows(rowIndex + 15).Visible = False
            dtgparmodel.Rows(rowIndex + 16).Visible = False

            ' With ProtocolVersion 2, offset 8 is always shown and offsets 13 and 14 are hidden,
            ' again overriding the loop.
            If ProtocolVersion = 2 Then
                dtgparmodel.Rows(rowIndex + 8).Visible = True
                dtgparmodel.Rows(rowIndex + 13).Visible = False
                dtgparmodel.Rows(rowIndex + 14).Visible = False
            End If
        ElseIf selection = GroupStates(2) Then
            ' The third state restores from offset 2 onward and forces offsets 1, 15 and 16
            ' visible, so it shows the rows the second state hides.
            dtgparmodel.Rows(rowIndex).Cells(0).Value = imgTreeMinus.Image
            For row = rowIndex + 2 To rowIndex + GroupSize - 1
                dtgparmodel.Rows(row).Visible = Groups(groupIndex).Entries(row Mod GroupSize).Visible
            Next
            dtgparmodel.Rows(rowIndex + 1).Visible = True
            dtgparmodel.Rows(rowIndex + 15).Visible = True
            dtgparmodel.Rows(rowIndex + 16).Visible = True

            If ProtocolVersion = 2 Then
                dtgparmodel.Rows(rowIndex + 8).Visible = True
                dtgparmodel.Rows(rowIndex + 13).Visible = False
                dtgparmodel.Rows(rowIndex + 14).Visible = False
            End If
        ElseIf selection = SwitchStates(0) Then
            ' The switch states change only offset 3 and leave the tree icon as it is.
            dtgparmodel.Rows(rowIndex + 3).Visible = True
        ElseIf selection = SwitchStates(1) Then
            ' Hiding offset 3 also resets its value to the default text. Offsets 14 and 15 then
            ' get default lower and upper texts when they are Nothing or empty; the Nothing checks
            ' come first so that ToString cannot fail.
            dtgparmodel.Rows(rowIndex + 3).Visible = False
            dtgparmodel.Rows(rowIndex + 3).Cells(2).Value = DefaultSwitchText()

            If IsNothing(dtgparmodel.Rows(rowIndex + 14).Cells(2).Value) Then
                dtgparmodel.Rows(rowIndex + 14).Cells(2).Value = DefaultLowerText()
            End If
            If IsNothing(dtgparmodel.Rows(rowIndex + 15).Cells(2).Value) Then
                dtgparmodel.Rows(rowIndex + 15).Cells(2).Value = DefaultUpperText()
            End If
            If dtgparmodel.Rows(rowIndex + 14).Cells(2).Value.ToString = EmptyText() Then
                dtgparmodel.Rows(rowIndex + 14).Cells(2).Value = DefaultLowerText()
            End If
            If dtgparmodel.Rows(rowIndex + 15).Cells(2).Value.ToString = EmptyText() Then
                dtgparmodel.Rows(rowIndex + 15).Cells(2).Value = DefaultUpperText()
            End If
        ElseIf selection = GroupStates(3) Then
            ' The fourth state hides every row except offset 2. That row's label is rebuilt from
            ' the group title and the name of entry 2, and the icon is shown collapsed.
            For row = rowIndex + 3 To rowIndex + GroupSize - 1
                dtgparmodel.Rows(row).Visible = False
            Next
            dtgparmodel.Rows(rowIndex + 1).Visible = False
            dtgparmodel.Rows(rowIndex + 2).Visible = True
            dtgparmodel.Rows(rowIndex + 2).Cells(1).Value = Groups(groupIndex).Title + TitleSeparator() + Groups(groupIndex).Entries(2).Name + TitleSuffix()
            dtgparmodel.Rows(rowIndex).Cells(0).Value = imgTreeRight.Image
        ElseIf selection = showAll Then
            ' Shows every member row at its default visibility. If the selection matches none of
            ' the states, the rows are left unchanged.
            For row = rowIndex + 1 To rowIndex + GroupSize - 1
                dtgparmodel.Rows(row).Visible = Groups(groupIndex).Entries(row Mod GroupSize).Visible
            Next
            dtgparmodel.Rows(rowIndex).Cells(0).Value = imgTreeMinus.Image
        End If
' Target for rows whose type text is not a group header under the current GroupMode.
under01:
    End Sub

    '------------------------------------------------------------------------------
End Class
End Namespace
