Imports Core
Imports ParameterManager

''' <summary>Upload targets (SQL, MQTT, SMB, URL): choosing one, adding and editing rows, refresh and the row commands.</summary>
Public Class UploadTargetTests
    ''' <summary>
    ''' Calls a form method by name through reflection, public or not; Invoke writes ByRef results
    ''' back into args, which the row-check test reads after ValidateRowInput and ValidateDetailRow.
    ''' </summary>
    Private Shared Function Run(ByVal f As frmMain, ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(frmMain).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(f, args)
    End Function

    ''' <summary>The form on the data upload view with the radio's target chosen, its grid and the messages emptied.</summary>
    Private Shared Function Choose(ByVal radio As Func(Of frmMain, RadioButton), Optional ByVal grid As Func(Of frmMain, DataGridView) = Nothing) As frmMain
        Dim f = UiTest.StartMain()
        ' The upload view is clicked only while its panel is hidden, so repeated calls within one
        ' test stay on that view.
        If Not f.UploadPanel.Visible Then f.DataUploadMenuItem.PerformClick()
        radio(f).PerformClick()
        ' The grid and the messages are emptied so row indexes and Errors start from nothing for
        ' each target.
        If grid IsNot Nothing Then grid(f).Rows.Clear()
        f.InfoGrid.Rows.Clear()
        ' Add opens after a passing check; these tests start from there.
        f.AddMenuItem.Enabled = True
        Return f
    End Function

    Private Shared Function Texts(ByVal g As DataGridView) As String()
        ' Each row becomes its cells joined by a bar, an empty cell giving an empty part, so two
        ' grid states compare row by row as string arrays.
        Return g.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", Enumerable.Range(0, g.ColumnCount).Select(Function(i) CStr(r.Cells(i).Value)))).ToArray()
    End Function

    Private Shared Function Errors(ByVal f As frmMain) As String()
        ' Only message rows whose column 0 is 2 count as errors; each becomes column 1, a bar,
        ' then column 2, such as 0| followed by MsgNoSqlServer.
        Return f.InfoGrid.Rows.Cast(Of DataGridViewRow).Where(Function(r) CInt(r.Cells(0).Value) = 2).Select(Function(r) CStr(r.Cells(1).Value) & "|" & CStr(r.Cells(2).Value)).ToArray()
    End Function

    ''' <summary>The four targets: radio, grid, and the columns DeleteRowsByKey reads the key from and compares.</summary>
    Private Shared ReadOnly Targets As (radio As Func(Of frmMain, RadioButton), grid As Func(Of frmMain, DataGridView), keyCols As Integer())() = {
        (Function(f) f.SqlRadioButton, Function(f) f.SqlGrid, {9, 10}), (Function(f) f.MqttRadioButton, Function(f) f.mqttGrid, {9}),
        (Function(f) f.CustomRadioButton, Function(f) f.CustomGrid, {9}), (Function(f) f.urlRadioButton, Function(f) f.urlGrid, {8, 9})}

    ''' <summary>Chooses the target and adds three rows: column 0 holds a, b, c, the key columns 5, 7, 5.</summary>
    Private Shared Function ThreeRows(ByVal t As (radio As Func(Of frmMain, RadioButton), grid As Func(Of frmMain, DataGridView), keyCols As Integer())) As frmMain
        ' Rows 0 and 2 share key 5 and row 1 has 7, so a key-based delete leaves a single row, and
        ' column 0 shows which rows a command moved or removed.
        Dim f = Choose(t.radio, t.grid)
        For i = 0 To 2
            f.AddMenuItem.PerformClick()
            ' The messages from each Add are dropped so later Errors checks see only the command
            ' under test.
            f.InfoGrid.Rows.Clear()
            ' Indexing the string gives a Char, so column 0 holds a, b and c.
            t.grid(f).Rows(i).Cells(0).Value = "abc"(i)
            For Each c In t.keyCols
                t.grid(f).Rows(i).Cells(c).Value = {"5", "7", "5"}(i)
            Next
        Next
        Return f
    End Function

    Private Shared Function Column0(ByVal g As DataGridView) As String
        Return String.Concat(g.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
    End Function

    Friend Shared Sub SelectRow(ByVal g As DataGridView, ByVal row As Integer, Optional ByVal col As Integer = 0)
        ' CurrentCell is set before ClearSelection because moving the current cell can select it;
        ' selecting the whole row last gives the commands both a current cell and a selected row.
        g.CurrentCell = g.Rows(row).Cells(col)
        g.ClearSelection()
        g.Rows(row).Selected = True
    End Sub

    <Fact>
    Public Sub ChoosingATargetShowsItsSettingsAndRows()
        Dim f = UiTest.StartMain()
        ' Before a target is chosen (view 0) the SQL panel the form starts with is shown.
        f.BoxInfoMenuItem.PerformClick()
        ' View 0 means no target is chosen yet; entering the upload view from there must show the
        ' SQL panel and set AnalogParameterType to 1.
        AppState.ViewMode = 0
        f.DataUploadMenuItem.PerformClick()
        Assert.True(f.SqlPanel.Visible And AppState.AnalogParameterType = 1)
        AppState.SqlConfig.Server = "db.local" : AppState.MqttConfig.Broker = "broker.local"
        AppState.SmbConfig.ModeCode = 7 : AppState.UrlConfig.Address = "http://box/in"
        ' One record with LocalAddr 3; AnalogEntryCount 1 makes LoadDeviceData read just this
        ' entry into every target's grid and setting boxes.
        AppState.PLCAddr(0) = New AppState.GridRecord With {.Kind = 1, .AddrType = 2, .DataValue = 7, .StateIndex = 1, .Src_Addr = "temp",
            .Name = "col_temp", .Enable = 1, .Addr = 2051, .LocalAddr = 3, .Enabled = 1, .Text = ""}
        AppState.AnalogEntryCount = 1
        Try
            Run(f, "LoadDeviceData", 1, 1, True)
            ' The setting texts are read here, after LoadDeviceData and before any target is
            ' chosen; each tuple also names the column holding Src_Addr or Name, and SMB mode code
            ' 7 must show as Mode 7.
            Dim views = {(Targets(0), f.SqlServerBox.Text, "db.local", 6, "temp"), (Targets(1), f.mqttBrokerComboBox.Text, "broker.local", 2, "temp"),
                         (Targets(2), CStr(f.smbModeComboBox.SelectedItem), "Mode 7", 7, "col_temp"), (Targets(3), f.urlAddrNameComboBox.Text, "http://box/in", 2, "col_temp")}
            For Each v In views
                Choose(v.Item1.radio)
                Dim g = v.Item1.grid(f)
                Assert.True(g.Parent.Visible)
                ' Choosing a target leaves exactly one of the four panels visible.
                Assert.Equal(1, {f.SqlPanel, f.MqttPanel, f.CustomPanel, f.urlPanel}.Count(Function(p) p.Visible))
                Assert.Equal(v.Item3, v.Item2)
                Assert.Equal(v.Item5, g.Rows(0).Cells(v.Item4).Value)
                ' The ShowDB rules hide the address column for device type 0.
                Assert.Equal(Resources.UiStrings.AddressHeading, g.Columns.Cast(Of DataGridViewColumn).Single(Function(c) Not c.Visible).HeaderText)
                ' LocalAddr 3 lands in column 9, or in column 8 of the URL grid.
                Assert.Equal("3", CStr(g.Rows(0).Cells(If(g Is f.urlGrid, 8, 9)).Value))
            Next
        Finally
            ' AppState is shared by every test, so default settings and no entries are put back
            ' and loaded again.
            AppState.AnalogEntryCount = 0
            AppState.SqlConfig = New AppState.SqlSettings : AppState.MqttConfig = New AppState.MqttSettings
            AppState.SmbConfig = New AppState.SmbSettings : AppState.UrlConfig = New AppState.UrlSettings
            Run(f, "LoadDeviceData", 1, 1, True)
        End Try
    End Sub

    <Fact>
    Public Sub AddedRowIsEditedThroughTheCellHandlers()
        Dim f = Choose(Function(x) x.SqlRadioButton, Function(x) x.SqlGrid)
        ' The device type lives in shared AppState, so it is reset in Finally even when an
        ' assertion fails.
        AppState.DeviceType = 4
        Try
            ' Under device type 4 entering an item with "Bit" in its name sets the address to 1; the
            ' entered cell gets size 9, a cell being edited size 10.
            f.AddMenuItem.PerformClick()
            ' A new row's type and item cells are combo cells: the type list equals RowTypes and
            ' the item list includes CommandNames(0).
            Assert.Equal(AppState.RowTypes, CType(f.SqlGrid.Rows(0).Cells(1), DataGridViewComboBoxCell).Items.Cast(Of String))
            Assert.Contains(AppState.CommandNames(0), CType(f.SqlGrid.Rows(0).Cells(2), DataGridViewComboBoxCell).Items.Cast(Of String))
            f.SqlGrid.Rows(0).Cells(2).Value = "Bit"
            f.SqlGrid.CurrentCell = f.SqlGrid.Rows(0).Cells(2)
            Assert.Equal(1, f.SqlGrid.Rows(0).Cells(3).Value)
            Assert.Equal(9.0F, f.SqlGrid.CurrentCell.Style.Font.Size)
            f.SqlGrid.BeginEdit(False)
            Assert.Equal(10.0F, f.SqlGrid.CurrentCell.Style.Font.Size)
            f.SqlGrid.EndEdit()
            ' The MQTT grid runs the same rule when an edit ends.
            Choose(Function(x) x.MqttRadioButton, Function(x) x.mqttGrid)
            f.AddMenuItem.PerformClick()
            ' In the MQTT grid the item sits in column 4 and the address in column 5; after
            ' EndEdit, Byte leaves 0 there and the font returns to size 9.
            f.mqttGrid.Rows(0).Cells(4).Value = "Byte"
            f.mqttGrid.CurrentCell = f.mqttGrid.Rows(0).Cells(4)
            f.mqttGrid.BeginEdit(False)
            Assert.Equal(10.0F, f.mqttGrid.CurrentCell.Style.Font.Size)
            f.mqttGrid.EndEdit()
            Assert.Equal(0, f.mqttGrid.Rows(0).Cells(5).Value)
            Assert.Equal(9.0F, f.mqttGrid.CurrentCell.Style.Font.Size)
        Finally
            AppState.DeviceType = 0
        End Try
    End Sub

    <Fact>
    Public Sub AddressEditorOpensOnType12DataBlocks()
        AppState.DeviceType = 12
        Try
            ' SQL, MQTT and URL all open frmCellEditor; the item
            ' is two columns left of the clicked value cell.
            For Each t In {(Targets(0), 4), (Targets(1), 6), (Targets(3), 5)}
                Dim f = Choose(t.Item1.radio, t.Item1.grid)
                Dim g = t.Item1.grid(f)
                f.AddMenuItem.PerformClick()
                ' Item and value columns pair as 2 and 4 in SQL, 4 and 6 in MQTT, and 3 and 5 in
                ' URL.
                g.Rows(0).Cells(t.Item2 - 2).Value = "DB"
                g.Rows(0).Cells(t.Item2).Value = "1"
                g.CurrentCell = g.Rows(0).Cells(t.Item2)
                f.ActiveControl = g
                ' The cell editor is modal, so a UI timer fills its first text box and presses its
                ' accept button while the click handler waits.
                Dim answer As New Timer With {.Interval = 50}
                AddHandler answer.Tick, Sub()
                                            Dim ed = Application.OpenForms.OfType(Of frmCellEditor).FirstOrDefault()
                                            If ed Is Nothing OrElse Not ed.Visible Then Return
                                            answer.Stop()
                                            ed.Controls.OfType(Of TextBox).First().Text = "DB1.4"
                                            ed.AcceptButton.PerformClick()
                                        End Sub
                answer.Start()
                ' OnCellClick is protected, so reflection raises CellClick for the value column of
                ' row 0, as a mouse click would.
                GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(t.Item2, 0)})
                answer.Stop()
                ' The text accepted in the editor is written back into the clicked cell.
                Assert.Equal("DB1.4", g.Rows(0).Cells(t.Item2).Value)
            Next
        Finally
            AppState.DeviceType = 0
        End Try
    End Sub

    <Fact>
    Public Sub SmbModeSetsColumnsAndOptions()
        Dim f = Choose(Function(x) x.CustomRadioButton)
        ' Mode index 4 hides column 6, disables the extended send and read options and the binary
        ' send panel, and renames column 7; index 0 undoes all of it.
        f.smbModeComboBox.SelectedIndex = 4
        Assert.False(f.CustomGrid.Columns(6).Visible)
        Assert.False(f.sendExWordCheckBox.Enabled Or f.readExByteCheckBox.Enabled Or f.binSendPanel.Enabled)
        Assert.Equal(Resources.UiStrings.Msg_SmbAltHeaderKey, f.CustomGrid.Columns(7).HeaderText)
        f.smbModeComboBox.SelectedIndex = 0
        Assert.True(f.CustomGrid.Columns(6).Visible And f.sendExWordCheckBox.Enabled And f.binSendPanel.Enabled)
        Assert.Equal(Resources.UiStrings.Msg_SmbNameHeaderKey, f.CustomGrid.Columns(7).HeaderText)
    End Sub

    <Fact>
    Public Sub RefreshStoresRowsThatRefillTheSameGrid()
        Dim f = UiTest.StartMain()
        ' Per target: settings typed (the first is cleared and loaded again), two rows, and the load that refills.
        Dim cases = {
            (Targets(0), {(CType(f.SqlServerBox, Control), "db.local"), (f.SqlDatabaseBox, "plant"), (f.SqlUserBox, "sa"), (f.SqlPasswordBox, "pw")},
             {New Object() {Nothing, AppState.RowTypes(0), "Word", "", "7", "Word", "temp", "col_temp", AppState.statusstr(1), "3", "4", True, "note"},
              New Object() {Nothing, AppState.RowTypes(9), "Byte", "", "64000", AppState.FormatNames(2), "calc", "col_calc", AppState.statusstr(2), "5", "6", False, "X*2"}}, "LoadSettingsToControls"),
            (Targets(1), {(CType(f.mqttBrokerComboBox, Control), "broker.local"), (f.mqttUserNameBox, "u"), (f.mqttPasswordBox, "p"), (f.mqttClientIdBox, "c")},
             {New Object() {Nothing, AppState.ItemTypeNames(2), "temp", "key1", "Word", "", "7", "Word", AppState.statusstr(1), "3", True, ""},
              New Object() {Nothing, AppState.ItemTypeNames(7), "hum", "key2", "Float", "", "8", "Float", AppState.statusstr(0), "4", False, ""}}, "LoadPrimaryDetails"),
            (Targets(2), {(CType(f.smbListBox, Control), "10.0.0.5")},
             {New Object() {Nothing, AppState.DetailTypeNames(0), "Word", "", "7", "Word", AppState.OptionNames(2), "temp", AppState.statusstr(1), "3", True, ""},
              New Object() {Nothing, AppState.DetailTypeNames(1), "Byte", "", "8", "Byte", AppState.OptionNames(0), "hum", AppState.statusstr(1), "4", False, ""}}, "LoadGeneralDetails"),
            (Targets(3), {(CType(f.urlAddrNameComboBox, Control), "http://box/in")},
             {New Object() {Nothing, AppState.UrlTypeNames(4), "temp", "Word", "", "7", "Word", AppState.statusstr(1), "3", "3", True, ""},
              New Object() {Nothing, AppState.UrlTypeNames(10), "hum", "Byte", "", "8", "Byte", AppState.statusstr(1), "4", "4", False, ""}}, "LoadUrlDetails")}
        Try
            ' For each target the settings are typed and two rows added, Ack stores them, and then
            ' the first setting box is cleared before the target's loader runs with
            ' AnalogEntryCount 2 to read both entries back.
            For Each c In cases
                Choose(c.Item1.radio, c.Item1.grid)
                Dim g = c.Item1.grid(f)
                For Each b In c.Item2
                    b.Item1.Text = b.Item2
                Next
                For Each values In c.Item3
                    f.AddMenuItem.PerformClick()
                    ' The new row is the last one; SetValues fills cells in column order starting
                    ' at column 0, which gets Nothing.
                    g.Rows(g.Rows.Count - 1).SetValues(values)
                Next
                f.InfoGrid.Rows.Clear()
                f.AckMenuItem.PerformClick()
                Assert.Empty(Errors(f))
                ' A snapshot of the rows as entered; the loader must rebuild the same rows and
                ' refill the cleared first box with its typed text.
                Dim entered = Texts(g)
                c.Item2(0).Item1.Text = ""
                AppState.AnalogEntryCount = 2
                Run(f, c.Item4)
                Assert.Equal(c.Item2(0).Item2, c.Item2(0).Item1.Text)
                Assert.Equal(entered, Texts(g))
            Next
        Finally
            AppState.AnalogEntryCount = 0
        End Try
    End Sub

    <Fact>
    Public Sub DeleteAsksAndRemovesTheSelectedRow()
        ' AnswerNext is armed before each click because the confirmation box blocks inside
        ' PerformClick; No keeps a, b, c, and Yes removes the selected row b.
        For Each t In Targets
            Dim f = ThreeRows(t)
            SelectRow(t.grid(f), 1)
            UiTest.AnswerNext("No")
            f.DeleteMenu.PerformClick()
            Assert.Equal("abc", Column0(t.grid(f)))
            UiTest.AnswerNext("Yes")
            f.DeleteMenu.PerformClick()
            Assert.Equal("ac", Column0(t.grid(f)))
        Next
    End Sub

    <Fact>
    Public Sub DeleteByKeyRemovesEveryRowWithTheCurrentRowsIndex()
        For Each t In Targets
            Dim f = ThreeRows(t)
            ' Row 0 has key 5, which it shares with row 2, so Yes removes both and leaves only the
            ' key 7 row; Cancel removes none.
            SelectRow(t.grid(f), 0)
            UiTest.AnswerNext("Cancel")
            f.DeleteCurrentDeviceMenu.PerformClick()
            Assert.Equal("abc", Column0(t.grid(f)))
            UiTest.AnswerNext("Yes")
            f.DeleteCurrentDeviceMenu.PerformClick()
            ' The check that follows renumbers column 0, so the row left is told by its key.
            Assert.Equal("7", t.grid(f).Rows.Cast(Of DataGridViewRow).Single().Cells(t.keyCols(0)).Value)
        Next
    End Sub

    <Fact>
    Public Sub ClearAsksAndEmptiesTheGrid()
        For Each t In Targets
            Dim f = ThreeRows(t)
            ' No keeps all three rows; Yes then removes every row of the target's grid.
            UiTest.AnswerNext("No")
            f.ClearMenu.PerformClick()
            Assert.Equal(3, t.grid(f).Rows.Count)
            UiTest.AnswerNext("Yes")
            f.ClearMenu.PerformClick()
            Assert.Equal(0, t.grid(f).Rows.Count)
        Next
    End Sub

    <Fact>
    Public Sub CopyCellPutsTheSelectedValueInEveryRow()
        For Each t In Targets
            Dim f = ThreeRows(t)
            ' The current cell is the first key column of row 1, value 7; Yes copies it into that
            ' column of every row while column 0 stays a, b, c.
            SelectRow(t.grid(f), 1, t.keyCols(0))
            UiTest.AnswerNext("Yes")
            f.RepairCellsMenuItem.PerformClick()
            Assert.All(t.grid(f).Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Equal("7", r.Cells(t.keyCols(0)).Value))
            Assert.Equal("abc", Column0(t.grid(f)))
            ' An empty source cell empties the column.
            t.grid(f).Rows(1).Cells(t.keyCols(0)).Value = Nothing
            UiTest.AnswerNext("Yes")
            f.RepairCellsMenuItem.PerformClick()
            Assert.All(t.grid(f).Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Null(r.Cells(t.keyCols(0)).Value))
        Next
    End Sub

    <Fact>
    Public Sub MoveUpSwapsTheSelectedRowWithTheOneAbove()
        For Each t In Targets
            Dim f = ThreeRows(t)
            ' Moving row 1 up puts key 7 first, while column 0 stays a, b, c in place; the
            ' selection follows the moved row to index 0.
            SelectRow(t.grid(f), 1)
            f.moveUpButton.PerformClick()
            Dim g = t.grid(f)
            Assert.Equal({"7", "5", "5"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(t.keyCols(0)).Value)))
            Assert.Equal("abc", Column0(g))
            Assert.Equal(0, g.SelectedRows(0).Index)
        Next
    End Sub

    <Fact>
    Public Sub EmptyServerBrokerAndPasswordAreChecked()
        Dim f = Choose(Function(x) x.SqlRadioButton)
        ' An empty server makes SaveSqlSettings return -1 and log one error; with the rest filled,
        ' an empty password still returns 0 and logs MsgNoSqlPassword as a non-error message.
        f.SqlServerBox.Text = ""
        Assert.Equal(-1, Run(f, "SaveSqlSettings"))
        Assert.Equal({"0|" & Resources.UiStrings.MsgNoSqlServer}, Errors(f))
        f.InfoGrid.Rows.Clear()
        f.SqlServerBox.Text = "db.local" : f.SqlDatabaseBox.Text = "plant" : f.SqlUserBox.Text = "sa" : f.SqlPasswordBox.Text = ""
        Assert.Equal(0, Run(f, "SaveSqlSettings"))
        Assert.Empty(Errors(f))
        Assert.Equal(Resources.UiStrings.MsgNoSqlPassword, f.InfoGrid.Rows(0).Cells(2).Value)
        ' The messages are not cleared between the two MQTT saves, so both errors, empty broker
        ' (-1) and then empty password (-5), are listed in that order.
        f.mqttBrokerComboBox.Text = ""
        Assert.Equal(-1, Run(f, "SaveMqttSettings"))
        f.mqttBrokerComboBox.Text = "broker.local" : f.mqttUserNameBox.Text = "u" : f.mqttPasswordBox.Text = ""
        Assert.Equal(-5, Run(f, "SaveMqttSettings"))
        Assert.Equal({"0|" & Resources.UiStrings.MsgNoBroker, "0|" & Resources.UiStrings.MsgNoMqttPassword}, Errors(f))
        ' A negative port is refused like a missing one.
        f.InfoGrid.Rows.Clear()
        ' The port text is kept and restored so the shared form keeps a valid port for later
        ' tests.
        Dim port = f.mqttPortBox.Text
        f.mqttPasswordBox.Text = "p" : f.mqttPortBox.Text = "-1"
        Assert.Equal(-2, Run(f, "SaveMqttSettings"))
        Assert.Equal({"0|" & Resources.UiStrings.MsgNoMqttPort}, Errors(f))
        f.mqttPortBox.Text = port
    End Sub

    <Fact>
    Public Sub RowChecksReportTheRowAndDecodeTheParameter()
        Dim f = Choose(Function(x) x.SqlRadioButton, Function(x) x.SqlGrid)
        f.SqlServerBox.Text = "db.local" : f.SqlDatabaseBox.Text = "plant" : f.SqlUserBox.Text = "sa" : f.SqlPasswordBox.Text = "pw"
        f.AddMenuItem.PerformClick() : f.AddMenuItem.PerformClick()
        Dim good = New Object() {Nothing, AppState.RowTypes(4), "Word", "", "7", "Word", "temp", "col_temp", AppState.statusstr(1), "3", "4", True, "[MODE:10]x"}
        ' Row 0 holds these values through every case, so its stored record can be checked once
        ' the loop ends.
        f.SqlGrid.Rows(0).SetValues(good)
        ' Each case changes one cell of the second row and expects its message.
        For Each c In {(1, CObj("Nonsense"), Resources.UiStrings.MsgInvalidRowType), (6, CObj(New String("n"c, 65)), Resources.UiStrings.MsgNameTooLong),
                       (5, CObj(AppState.FormatNames(0)), Resources.UiStrings.StateNotAllowed)}
            f.SqlGrid.Rows(1).SetValues(good)
            ' Column 1 gets an unknown type, column 6 a 65-character name, or column 5
            ' FormatNames(0); each must give one error naming row 2, the one-based number of index
            ' 1.
            f.SqlGrid.Rows(1).Cells(c.Item1).Value = c.Item2
            f.InfoGrid.Rows.Clear()
            f.AckMenuItem.PerformClick()
            Assert.Equal({"1|" & Resources.UiStrings.RowPrefix & "2" & c.Item3}, Errors(f))
        Next
        ' Row 1 passed every time: "[MODE:10]" became the code 10 * 256, the rest stayed text.
        Assert.Equal(2560, AppState.PLCAddr(0).Code)
        Assert.Equal("x", AppState.PLCAddr(0).Text)
        ' Kind 7 keeps a one-character remainder after "[UNIT:3]", and index -1 wraps to 255.
        f.SqlGrid.Rows(1).SetValues(good)
        f.SqlGrid.Rows(1).Cells(1).Value = AppState.RowTypes(2) : f.SqlGrid.Rows(1).Cells(10).Value = "-1" : f.SqlGrid.Rows(1).Cells(12).Value = "[UNIT:3]5"
        f.InfoGrid.Rows.Clear()
        f.AckMenuItem.PerformClick()
        Assert.Empty(Errors(f))
        ' PLCAddr(1) holds the second row, so the stored records follow grid order.
        Assert.Equal({"5", "255"}, {AppState.PLCAddr(1).Text, CStr(AppState.PLCAddr(1).LocalAddr)})
        ' The MQTT and SMB rows wrap object -1 to 255 too; an SMB row of a type without options may leave its option empty.
        For Each t In {(Targets(1), "ValidateRowInput", New Object() {Nothing, AppState.ItemTypeNames(2), "temp", "key1", "Word", "", "7", "Word", AppState.statusstr(1), "-1", True, ""}),
                       (Targets(2), "ValidateDetailRow", New Object() {Nothing, AppState.DetailTypeNames(2), "Word", "", "7", "Word", Nothing, "temp", AppState.statusstr(1), "-1", True, ""})}
            Choose(t.Item1.radio, t.Item1.grid)
            f.AddMenuItem.PerformClick()
            t.Item1.grid(f).Rows(0).SetValues(t.Item3)
            ' The validator takes the row index first and hands its record back through the second
            ' argument; reflection copies it into args(1), where LocalAddr must read 255 and the
            ' result 0.
            Dim args = New Object() {0, Nothing, Nothing, 0}
            Assert.Equal(0, Run(f, t.Item2, args))
            Assert.Equal(255, CInt(CType(args(1), AppState.GridRecord).LocalAddr))
        Next
    End Sub
End Class
