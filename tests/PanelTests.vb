Imports Core
Imports ParameterManager

''' <summary>Panels, parameter and template grids, IO grid and channel list.</summary>
Public Class PanelTests
    ''' <summary>
    ''' Calls a method of the form by name, public or not, passing args; GetMethod throws if the
    ''' name is overloaded.
    ''' </summary>
    Private Shared Function Inv(ByVal f As frmMain, ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(frmMain).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(f, args)
    End Function

    ''' <summary>Clicks cell (r, c) as the mouse does: it becomes current, then the grid raises the event.</summary>
    Friend Shared Sub Click(ByVal g As DataGridView, ByVal r As Integer, ByVal c As Integer, Optional ByVal raise As String = "OnCellClick")
        ' CurrentCell is set first so a handler that reads it sees the clicked cell; raise names
        ' the protected On method to call, such as OnCellDoubleClick.
        g.CurrentCell = g.Rows(r).Cells(c)
        GetType(DataGridView).GetMethod(raise, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(c, r)})
    End Sub

    ''' <summary>Types (or picks) v into cell (r, c) and leaves it, raising CellBeginEdit and CellEndEdit.</summary>
    Friend Shared Sub Edit(ByVal g As DataGridView, ByVal r As Integer, ByVal c As Integer, ByVal v As String)
        g.CurrentCell = g.Rows(r).Cells(c)
        ' BeginEdit(True) opens the editing control with its text selected, so assigning Text
        ' replaces it.
        g.BeginEdit(True)
        If TypeOf g.EditingControl Is ComboBox Then CType(g.EditingControl, ComboBox).SelectedItem = v Else g.EditingControl.Text = v
        g.EndEdit()
    End Sub

    ''' <summary>The channel grid on its panel with n empty channel pairs (the loaded channels dropped).</summary>
    Private Shared Function Channels(ByVal f As frmMain, ByVal n As Integer) As DataGridView
        ' ScanRows and the grid are cleared so no loaded channel remains; each plus click then
        ' adds a pair of rows, main then sub, so pair k starts at row 2k.
        Array.Clear(AppState.ScanRows, 0, AppState.ScanRows.Length)
        f.dtgSetAdd.Rows.Clear()
        f.ModbusMenuItem.PerformClick()
        For i As Integer = 1 To n
            f.plusButton.PerformClick()
        Next
        Return f.dtgSetAdd
    End Function

    ''' <summary>
    ''' Clicks each view item and expects exactly its panel visible, its grid shown, and the move-up
    ''' button and CSV import and export available only on the upload view.
    ''' </summary>
    <Fact>
    Public Sub ViewItemsShowTheirPanels()
        Dim f = UiTest.StartMain()
        Dim items = {f.BoxInfoMenuItem, f.NetParamsMenuItem, f.ComParamsMenuItem, f.ScanListMenuItem, f.ModbusMenuItem, f.DataUploadMenuItem}
        Dim panels = {f.HomePanel, f.EditPanel, f.ReportPanel, f.IoInPanel, f.DetailsPanel, f.UploadPanel}
        Dim grids = {Nothing, f.dtgparmodel, f.dtgpartamodel, f.dtgsvparam, f.dtgSetAdd, f.SqlGrid}
        f.SqlRadioButton.PerformClick()
        For i As Integer = 0 To 5
            items(i).PerformClick()
            For j As Integer = 0 To 5
                Assert.Equal(i = j, panels(j).Visible)
            Next
            ' The home view has no grid to check.
            If grids(i) IsNot Nothing Then Assert.True(grids(i).Visible)
            Assert.Equal(i = 5, f.moveUpButton.Visible)
            Assert.Equal(i = 5, f.ExportCsvMenuItem.Enabled And f.ImportCsvMenuItem.Enabled)
        Next
        ' Returns to home so later tests start from the start view.
        f.BoxInfoMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' At access level 1 every view item, home included, answers with a box titled with the app
    ''' title and home stays shown; level 0 is restored in Finally.
    ''' </summary>
    <Fact>
    Public Sub PanelsAreRefusedWhileNavigationIsDisabled()
        Dim f = UiTest.StartMain()
        f.BoxInfoMenuItem.PerformClick()
        Inv(f, "ApplyAccessLevel", 1)
        Try
            For Each item In {f.NetParamsMenuItem, f.ComParamsMenuItem, f.ScanListMenuItem, f.ModbusMenuItem, f.DataUploadMenuItem, f.BoxInfoMenuItem}
                ' box returns the title of the box that the next item click shows.
                Dim box = UiTest.AnswerNext("OK")
                item.PerformClick()
                Assert.Equal(Resources.UiStrings.AppTitle, box())
                Assert.True(f.HomePanel.Visible)
            Next
        Finally
            Inv(f, "ApplyAccessLevel", 0)
        End Try
    End Sub

    ''' <summary>
    ''' For each view mode 0 to 4 the upload view shows one upload panel, SQL for both 0 and 3, and
    ''' with all grids empty every mode but 0 adds one hint row; the channel view then shows its own
    ''' hint.
    ''' </summary>
    <Fact>
    Public Sub OverviewShowsTheViewOfViewModeAndEmptyGridsGetAHint()
        Dim f = UiTest.StartMain()
        Dim views = {f.SqlPanel, f.CustomPanel, f.MqttPanel, f.SqlPanel, f.urlPanel}
        For Each g In {f.SqlGrid, f.mqttGrid, f.CustomGrid, f.urlGrid, f.dtgSetAdd}
            g.Rows.Clear()
        Next
        For m As Integer = 0 To 4
            f.BoxInfoMenuItem.PerformClick()
            AppState.ViewMode = m
            f.DataUploadMenuItem.PerformClick()
            For Each p In {f.SqlPanel, f.MqttPanel, f.CustomPanel, f.urlPanel}
                Assert.Equal(p Is views(m), p.Visible)
            Next
            Assert.Equal(If(m = 0, 0, 1), f.InfoGrid.Rows.Count)
            If m > 0 Then Assert.Equal(Resources.UiStrings.OverviewHint, f.InfoGrid.Rows(0).Cells(2).Value)
        Next
        f.ModbusMenuItem.PerformClick()
        Assert.Equal(Resources.UiStrings.DetailsHint, f.InfoGrid.Rows(0).Cells(2).Value)
        ' ViewMode is shared state, so it is put back to 0.
        AppState.ViewMode = 0
        f.BoxInfoMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' At start row 0 heads an expanded group, row 20 a collapsed one, row 21 is hidden and row 1
    ''' holds a switch-state combo; the template grid starts with its extension row set to
    ''' ExtendModes(1).
    ''' </summary>
    <Fact>
    Public Sub StartFillsParameterAndTemplateGrids()
        Dim f = UiTest.StartMain()
        Dim g = f.dtgparmodel
        Assert.Equal("net1.use", g.Rows(0).Cells(1).Value)
        Assert.Same(f.imgTreeMinus.Image, g.Rows(0).Cells(0).Value)
        Assert.Same(f.imgTreeRight.Image, g.Rows(20).Cells(0).Value)
        Assert.Same(f.picStateNone.Image, g.Rows(1).Cells(0).Value)
        Assert.Equal(Catalog.SwitchStates(0), g.Rows(1).Cells(2).Value)
        Assert.IsType(Of DataGridViewComboBoxCell)(g.Rows(1).Cells(2))
        Assert.Equal(Catalog.ComPorts(4), g.Rows(19).Cells(2).Value)
        Assert.Equal({True, False, False, False}, {g.Rows(2).Visible, g.Rows(8).Visible, g.Rows(15).Visible, g.Rows(21).Visible})
        Assert.True(g.Rows(20).Visible)
        Dim t = f.dtgpartamodel
        Assert.Equal("ext1.extension", t.Rows(0).Cells(1).Value)
        Assert.Equal(TextHelper.ExtendModes(1), t.Rows(0).Cells(2).Value)
        Assert.False(t.Rows(1).Visible)
        Assert.Equal(FormTemplates.Templates(0).Entries(3).Value, t.Rows(3).Cells(2).Value)
        Assert.Equal(3, g.Rows(0).Cells.Count)
    End Sub

    ''' <summary>
    ''' Device type 16 gives 1 and sets isAmr of channel 16 to 1, type 5 gives 0, and protocol
    ''' version 2 gives -1 even with type 5.
    ''' </summary>
    <Fact>
    Public Sub ResolveTypeFlagMarksMeterChannelsOfUnitOne()
        Dim f = UiTest.StartMain()
        Try
            AppState.DeviceType = 16
            Assert.Equal(1, Inv(f, "ResolveTypeFlag"))
            Assert.Equal(1, AppState.gCfgChannel(16).isAmr)
            AppState.DeviceType = 5
            Assert.Equal(0, Inv(f, "ResolveTypeFlag"))
            AppState.ProtocolVersion = 2
            Assert.Equal(-1, Inv(f, "ResolveTypeFlag"))
        Finally
            ' Both values are shared, so they are reset to version 1 and type 0.
            AppState.ProtocolVersion = 1 : AppState.DeviceType = 0
        End Try
    End Sub

    ''' <summary>
    ''' For each overview grid, the address column at the given index is visible for device type 4
    ''' only, of 4, 12 and 0, and ProtocolMode 1 on the first device swaps its heading for
    ''' AddressHeadingAlt.
    ''' </summary>
    <Fact>
    Public Sub AddressColumnShowsForListedDeviceTypesOnly()
        Dim f = UiTest.StartMain()
        Dim cases = {("SqlShowDB", f.SqlGrid, 3), ("MqttShowDB", f.mqttGrid, 5), ("SmbShowDB", f.CustomGrid, 3), ("UrlShowDB", f.urlGrid, 4)}
        Try
            For Each c In cases
                For Each d In {4, 12, 0}
                    AppState.DeviceType = d
                    Inv(f, c.Item1)
                    Assert.Equal(d = 4, c.Item2.Columns(c.Item3).Visible)
                Next
                AppState.DeviceInfo(0).ProtocolMode = 1
                Inv(f, c.Item1)
                Assert.Equal(Resources.UiStrings.AddressHeadingAlt, c.Item2.Columns(c.Item3).HeaderCell.Value)
                AppState.DeviceInfo(0).ProtocolMode = 0
                ' Run again with mode 0 so the grid keeps its usual heading after the case.
                Inv(f, c.Item1)
            Next
        Finally
            AppState.DeviceType = 0 : AppState.DeviceInfo(0).ProtocolMode = 0
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the tree cell of row 0 collapses and then expands its group; header clicks toggle
    ''' nothing; the state combo hides and shows the group; editing an address shows its hint.
    ''' </summary>
    <Fact>
    Public Sub ParameterGroupCollapsesAndExpands()
        Dim f = UiTest.StartMain()
        f.NetParamsMenuItem.PerformClick()
        ' Reloads the grids so collapsing done by earlier tests does not carry over.
        Inv(f, "LoadParameterGrids")
        Dim g = f.dtgparmodel
        Click(g, 0, 0)
        Assert.Same(f.imgTreeRight.Image, g.Rows(0).Cells(0).Value)
        Assert.False(g.Rows(2).Visible)
        ' A click on a column header (row -1) toggles no group, whether a cell of column 0 or none is current.
        For Each grid In {(g, "OnPrimaryGridCellClick"), (f.dtgpartamodel, "OnSecondaryGridCellClick")}
            Dim shown = grid.Item1.Rows(0).Cells(0).Value
            For Each current In {grid.Item1.Rows(0).Cells(0), Nothing}
                grid.Item1.CurrentCell = current
                ' Row -1 is the header row; the handler is called directly with grid and event
                ' arguments.
                Inv(f, grid.Item2, grid.Item1, New DataGridViewCellEventArgs(0, -1))
                Assert.Same(shown, grid.Item1.Rows(0).Cells(0).Value)
            Next
        Next
        Click(g, 0, 0)
        Assert.Same(f.imgTreeMinus.Image, g.Rows(0).Cells(0).Value)
        Assert.True(g.Rows(2).Visible)
        Assert.False(g.Rows(8).Visible)
        ' The state combo: Off hides the group, On shows it again.
        Edit(g, 0, 2, Catalog.GroupStates(0))
        Assert.False(g.Rows(2).Visible)
        Edit(g, 0, 2, Catalog.GroupStates(1))
        Assert.True(g.Rows(2).Visible)
        ' Editing the address shows its hint.
        g.CurrentCell = g.Rows(2).Cells(2)
        g.BeginEdit(True)
        ' Cancelled, so only the start of the edit matters and the address value is left as it
        ' was.
        g.CancelEdit() : g.EndEdit()
        Assert.Equal(Resources.UiStrings.TypeAInfo, f.InfoGrid.Rows(0).Cells(2).Value)
        ' Restores the grids for later tests.
        Inv(f, "LoadParameterGrids")
    End Sub

    ''' <summary>
    ''' Collapsing group 0 hides rows 1 to Catalog.RowCount - 1 and leaves every other row's
    ''' visibility as it was.
    ''' </summary>
    <Fact>
    Public Sub CollapsedGroupHidesExactlyItsRows()
        Dim f = UiTest.StartMain()
        f.NetParamsMenuItem.PerformClick()
        Inv(f, "LoadParameterGrids")
        Dim g = f.dtgparmodel
        Dim before = g.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Visible).ToArray()
        Click(g, 0, 0)
        For i As Integer = 0 To g.Rows.Count - 1
            Assert.Equal(If(i >= 1 And i < Catalog.RowCount, False, before(i)), g.Rows(i).Visible)
        Next
        ' An off group is never toggled; DHCP addressing hides the gateway row of its group.
        Click(g, 20, 0)
        Assert.Same(f.imgTreeRight.Image, g.Rows(20).Cells(0).Value)
        ' Expands group 0 again so its rows can be checked.
        Click(g, 0, 0)
        ' The second switch state on row 1 hides row 4, the gateway; the first shows it again.
        Edit(g, 1, 2, Catalog.SwitchStates(1))
        Assert.False(g.Rows(4).Visible)
        Edit(g, 1, 2, Catalog.SwitchStates(0))
        Assert.True(g.Rows(4).Visible)
        Inv(f, "LoadParameterGrids")
    End Sub

    ''' <summary>
    ''' Collapse and expand of the first template section, the input and extended-mode rows and
    ''' their hints, and the state row of the second section, which starts at
    ''' FormTemplates.RowCount.
    ''' </summary>
    <Fact>
    Public Sub TemplateSectionCollapsesExpandsAndSetsItsInput()
        Dim f = UiTest.StartMain()
        f.ComParamsMenuItem.PerformClick()
        Inv(f, "LoadParameterGrids")
        Dim t = f.dtgpartamodel
        Click(t, 0, 0)
        Assert.False(t.Rows(2).Visible)
        Click(t, 0, 0)
        Assert.True(t.Rows(2).Visible)
        Assert.False(t.Rows(1).Visible)
        ' Editing the input shows its hint.
        Edit(t, 6, 2, FormTemplates.Templates(0).Entries(6).Options(1))
        Assert.Equal(AppState.gInfoViewPart, f.InfoGrid.Rows(0).Cells(2).Value)
        ' Extended mode enabled: the input row above takes the first option (device type 0).
        Edit(t, 7, 2, Resources.UiStrings.EnabledLabel)
        Click(t, 7, 2)
        Assert.Equal(FormTemplates.Templates(0).Entries(6).Options(0), t.Rows(6).Cells(2).Value)
        Assert.Equal(Resources.UiStrings.ExtendInfoBasic, f.InfoGrid.Rows(f.InfoGrid.Rows.Count - 1).Cells(2).Value)
        ' The second section's state: Off collapses it when the edit ends, On shows it again.
        Dim n = FormTemplates.RowCount
        ' Row n is the second section's state row; row n + 2 is checked as one of its contents.
        Edit(t, n, 2, TextHelper.ExtendModes(0))
        Assert.False(t.Rows(n + 2).Visible)
        Edit(t, n, 2, TextHelper.ExtendModes(1))
        Assert.True(t.Rows(n + 2).Visible)
        Inv(f, "LoadParameterGrids")
    End Sub

    ''' <summary>
    ''' Two stored IO rows fill exactly two grid rows; row 0 shows its index as 001 and names from
    ''' its type and mode indices; editing the address resets a red back color to white; a new type
    ''' sets the description; a cell click clears the info selection.
    ''' </summary>
    <Fact>
    Public Sub IoGridShowsItsRowsAndTypeSetsDescription()
        Dim f = UiTest.StartMain()
        f.ScanListMenuItem.PerformClick()
        Dim g = f.dtgsvparam
        Try
            AppState.IoInRows(0) = New AppState.ParamRow With {.TypeIndex = 1, .Address = 100, .ModeIndex = 2, .DataValue = 5}
            AppState.IoInRows(1) = New AppState.ParamRow With {.TypeIndex = 5, .Address = 200, .DataValue = 7}
            ' Only entries 0 and 1 are set, and exactly two rows are expected.
            Inv(f, "FillIndexedRows")
            Assert.Equal(2, g.Rows.Count)
            Assert.Equal(g.ColumnCount, g.Rows(0).Cells.Count)
            Assert.Equal({"001", "Output", "Digital output", "100", AppState.DeviceModes(0).BasicModes(2), "5"},
                         Enumerable.Range(0, 6).Select(Function(c) CStr(g.Rows(0).Cells(c).Value)).ToArray())
            Assert.Equal("Register", g.Rows(1).Cells(1).Value)
            ' Set by hand so the edit can be seen to reset it to white.
            g.Rows(1).Cells(3).Style.BackColor = Color.Red
            Edit(g, 1, 3, "200")
            Assert.Equal(Color.White, g.Rows(1).Cells(3).Style.BackColor)
            Edit(g, 1, 1, "Timer")
            Assert.Equal("Timer value", g.Rows(1).Cells(2).Value)
            f.InfoGrid.Rows.Add(0, 0, "x")
            f.InfoGrid.Rows(0).Selected = True
            Click(g, 0, 3)
            Assert.Equal(0, f.InfoGrid.SelectedRows.Count)
        Finally
            ' IoInRows is shared; clearing and refilling leaves an empty grid for later tests.
            Array.Clear(AppState.IoInRows, 0, AppState.IoInRows.Length)
            Inv(f, "FillIndexedRows")
        End Try
    End Sub

    ''' <summary>
    ''' Two ScanRows entries with the same number 3 show as a main row and a sub row; Enter on a new
    ''' pair given number 3 copies type, interface, address and port from it.
    ''' </summary>
    <Fact>
    Public Sub LoadedChannelsAreShownAndEnterCopiesAnEarlierChannel()
        Dim f = UiTest.StartMain()
        Dim g = Channels(f, 0)
        AppState.ScanRows(0) = New AppState.RowData With {.Number = 3, .TypeIndex = 6, .NameIndex = 1, .SubTypeIndex = 1, .Channel = "100",
            .ParamIndex = 2, .OffsetFlag = 1, .EntryAddress = "192.168.0.50", .EntryType = 502, .Comment = "pump"}
        AppState.ScanRows(1) = New AppState.RowData With {.Number = 3, .TypeIndex = 6, .NameIndex = 1, .Channel = "100", .EntryAddress = "192.168.0.50", .EntryType = 502}
        Inv(f, "PopulateGrid", -1)
        Assert.Equal({"01 Main", "└ Sub"}, {CStr(g.Rows(0).HeaderCell.Value), CStr(g.Rows(1).HeaderCell.Value)})
        ' The comment column shows the comment after two spaces.
        Assert.Equal({"3", "Modbus TCP", "LAN1", "1: Input 1", "100", AppState.gCfgWrdFunc(6).strWrdNone(1), "192.168.0.50", "502", "  pump"},
                     {0, 1, 2, 3, 4, 5, 10, 11, 15}.Select(Function(c) CStr(g.Rows(0).Cells(c).Value)).ToArray())
        ' A new pair given channel number 3: Enter copies the channel's settings into it.
        f.plusButton.PerformClick()
        Edit(g, 2, 0, "3")
        GetType(DataGridView).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {New KeyEventArgs(Keys.Enter)})
        ' The new pair is the second main row, so its header reads 02; its comment cell keeps only
        ' the two spaces.
        Assert.Equal({"02 Main", "Modbus TCP", "LAN1", "192.168.0.50", "502", "  "},
                     {CStr(g.Rows(2).HeaderCell.Value), CStr(g.Rows(2).Cells(1).Value), CStr(g.Rows(2).Cells(2).Value), CStr(g.Rows(2).Cells(10).Value), CStr(g.Rows(2).Cells(11).Value), CStr(g.Rows(2).Cells(15).Value)})
        Channels(f, 0)
    End Sub

    ''' <summary>
    ''' A double-click adds a first pair and a hint; the type decides the input list and default
    ''' value, the input decides the function list and port, and a serial interface brings the
    ''' option list.
    ''' </summary>
    <Fact>
    Public Sub NewChannelGetsTheListsOfItsType()
        Dim f = UiTest.StartMain()
        Dim g = Channels(f, 0)
        GetType(DataGridView).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {EventArgs.Empty})
        ' One pair is two rows, main and sub.
        Assert.Equal(2, g.Rows.Count)
        Assert.Equal(Resources.UiStrings.EmptyListMessage, f.InfoGrid.Rows(0).Cells(2).Value)
        Edit(g, 0, 0, "1")
        Edit(g, 0, 1, "Modbus TCP")
        Assert.Equal(Catalog.gCfgInputsInRange(6), CType(g.Rows(0).Cells(3), DataGridViewComboBoxCell).Items.Cast(Of String))
        Assert.Equal("100", CStr(g.Rows(0).Cells(4).Value))
        Edit(g, 0, 2, "LAN1")
        Edit(g, 0, 3, "1: Input 1")
        Assert.Equal(AppState.gCfgWrdFunc(6).strWrdNone, CType(g.Rows(0).Cells(5), DataGridViewComboBoxCell).Items.Cast(Of String))
        Assert.Equal("502", CStr(g.Rows(0).Cells(11).Value))
        ' A serial interface takes the option list of the type.
        Edit(g, 0, 2, "COM2")
        Assert.Equal(FormTemplates.OptionLabels(6), CType(g.Rows(0).Cells(3), DataGridViewComboBoxCell).Items.Cast(Of String))
        ' Column 0 from the third row warns that rows share their channel number; the edited cell is enlarged meanwhile.
        f.plusButton.PerformClick()
        g.CurrentCell = g.Rows(2).Cells(0)
        g.BeginEdit(True)
        ' While the cell is edited its font is 10 point, and 9 after the edit ends.
        Assert.Equal(10.0F, g.Rows(2).Cells(0).Style.Font.Size)
        Assert.Equal(Resources.UiStrings.ChannelNoWarning, f.InfoGrid.Rows(0).Cells(2).Value)
        g.EndEdit()
        Assert.Equal(9.0F, g.Rows(2).Cells(0).Style.Font.Size)
        ' A double-click on a sub row's offset says where the offset is set.
        Click(g, 1, 8, "OnCellDoubleClick")
        Assert.Equal(Resources.UiStrings.HeaderHintMessage, f.InfoGrid.Rows(0).Cells(2).Value)
        Channels(f, 0)
    End Sub

    ''' <summary>
    ''' Each type gets its default port when its input is set with the port empty; BACnet/IP gets
    ''' none, a port already there is kept, and a serial interface from COM2 on gets none.
    ''' </summary>
    <Fact>
    Public Sub ChannelTypeGivesItsDefaultPort()
        Dim f = UiTest.StartMain()
        Dim g = Channels(f, 1)
        Edit(g, 0, 0, "1")
        Edit(g, 0, 2, "LAN1")
        For Each c In {({"MC protocol (Q/L)", "4998"}), ({"FINS", "9600"}), ({"S7-300/400", "102"}), ({"Modbus TCP", "502"}), ({"BACnet/IP", Nothing}), ({"FOCAS", "8193"})}
            g.Rows(0).Cells(11).Value = Nothing
            Edit(g, 0, 1, c(0))
            Edit(g, 0, 3, "1: Input 1")
            Assert.Equal(c(1), CStr(g.Rows(0).Cells(11).Value))
        Next
        ' A port already set is kept, and a serial interface from COM2 on gets none.
        g.Rows(0).Cells(11).Value = 600
        Edit(g, 0, 1, "FINS")
        Edit(g, 0, 3, "2: Input 2")
        Assert.Equal("600", CStr(g.Rows(0).Cells(11).Value))
        g.Rows(0).Cells(11).Value = Nothing
        Edit(g, 0, 2, "COM2")
        Edit(g, 0, 3, FormTemplates.OptionLabels(3)(1))
        Assert.Null(g.Rows(0).Cells(11).Value)
        Channels(f, 0)
    End Sub

    ''' <summary>
    ''' Three pairs give main rows 0, 2 and 4; rows 0 and 2 share number 1 and row 4 has number 2,
    ''' so a port change on row 2 concerns row 0 only.
    ''' </summary>
    <Fact>
    Public Sub DuplicateChannelNumberOffersToCopyTheNewValue()
        Dim f = UiTest.StartMain()
        Dim g = Channels(f, 3)
        Edit(g, 0, 0, "1") : Edit(g, 2, 0, "1") : Edit(g, 4, 0, "2")
        Edit(g, 0, 11, "502") : Edit(g, 4, 11, "502")
        ' Yes answers the conflict box and copies 600 into row 0; row 4, with another number,
        ' keeps 502.
        Dim box = UiTest.AnswerNext("Yes")
        Edit(g, 2, 11, "600")
        Assert.Equal(Resources.UiStrings.ConflictNoticeTitle, box())
        Assert.Equal({"600", "600", "502"}, {CStr(g.Rows(0).Cells(11).Value), CStr(g.Rows(2).Cells(11).Value), CStr(g.Rows(4).Cells(11).Value)})
        ' No leaves row 0 at 600 while row 2 takes 700.
        box = UiTest.AnswerNext("No")
        Edit(g, 2, 11, "700")
        Assert.Equal(Resources.UiStrings.ConflictNoticeTitle, box())
        Assert.Equal("600", CStr(g.Rows(0).Cells(11).Value))
        ' The same value as the other row asks nothing.
        box = UiTest.AnswerNext("Yes")
        Edit(g, 0, 11, "700")
        Assert.Null(box())
        Channels(f, 0)
    End Sub

    ''' <summary>
    ''' A Remote I/O channel whose function is entry 5 of list 12 opens a setup dialog from its
    ''' block end cell, and the value typed there, 64, replaces 48 and stays after the cell is left.
    ''' </summary>
    <Fact>
    Public Sub DataIoFunctionOpensTheIoSetupDialog()
        Dim f = UiTest.StartMain()
        Dim g = Channels(f, 1)
        Edit(g, 0, 0, "1")
        Edit(g, 0, 1, "Remote I/O")
        Edit(g, 0, 2, "LAN1")
        Edit(g, 0, 3, "1: Input 1")
        Edit(g, 0, 5, AppState.gCfgWrdFunc(12).strWrdNone(5))
        Edit(g, 0, 7, "48")
        g.Focus()
        ' Clicked while its editor is open, the block end takes the dialog's value and keeps it when left.
        g.BeginEdit(True)
        ' The first action fills the window's first text box and presses its accept button; the
        ' second, the click on row 0 column 7, opens the window.
        ParameterFileUi.WhileWindow(Sub(w)
                                 w.Controls.OfType(Of TextBox).First().Text = "64"
                                 CType(w.AcceptButton, Button).PerformClick()
                             End Sub, Sub() Click(g, 0, 7))
        ' Moving to column 6 leaves column 7 and ends its edit.
        g.CurrentCell = g.Rows(0).Cells(6)
        Assert.Equal("64", CStr(g.Rows(0).Cells(7).Value))
        Channels(f, 0)
    End Sub
End Class
