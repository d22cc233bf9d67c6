Imports Core
Imports ParameterManager

''' <summary>Channel inputs and functions kept through save, import and Enter copy; IO rows added and stored.</summary>
Public Class ChannelAndIoRowTests
    ''' <summary>
    ''' Reads row r of grid g at the given columns, in that order, as strings, so a whole row can be
    ''' compared with one array.
    ''' </summary>
    Private Shared Function Cells(ByVal g As DataGridView, ByVal r As Integer, ParamArray cols() As Integer) As String()
        Return cols.Select(Function(c) CStr(g.Rows(r).Cells(c).Value)).ToArray()
    End Function

    ''' <summary>
    ''' Sets channel 7, fills input, function and value, exports, starts fresh and imports, then
    ''' adds a pair with the same number and checks that Enter copies input and function across.
    ''' </summary>
    <Fact>
    Public Sub ChannelInputAndFunctionSurviveSaveImportAndEnterCopy()
        Dim f = ParameterFileUi.Ready()
        Dim path = ParameterFileUi.NewFile("inputs.txt")
        ParameterFileUi.SetChannel(f, "7", "valve")
        Dim g = f.dtgSetAdd
        f.ModbusMenuItem.PerformClick()
        PanelTests.Edit(g, 0, 1, "Modbus TCP")
        PanelTests.Edit(g, 0, 3, Catalog.gCfgInputsInRange(6)(2))
        PanelTests.Edit(g, 0, 5, "03 Read holding registers")
        PanelTests.Edit(g, 0, 7, "100")
        ' A value pair typed with the full-width point.
        g.Rows(0).Cells(8).Value = "2．4"
        ' The export is expected to turn the full-width point into an ASCII point, in the grid as
        ' well as in the file.
        f.DataUploadMenuItem.PerformClick()
        AppState.AnalogParameterType = 0
        ParameterFileUi.WithFile(path, Sub() f.ExportCsvMenuItem.PerformClick())
        Assert.Equal("2.4", g.Rows(0).Cells(8).Value)
        Assert.StartsWith("1,7,6,1,2,8,4,0,100,", IO.File.ReadAllLines(path).First(Function(l) l.EndsWith(",valve")))
        ParameterFileUi.FreshStart(f)
        ' Emptied so that what the import shows cannot be left over from before.
        g.Rows.Clear()
        ParameterFileUi.Import(f, path)
        Assert.Equal({"2: Input 2", "03 Read holding registers", "100"}, Cells(g, 0, 3, 5, 7))
        Assert.Equal(Catalog.gCfgInputsInRange(6), CType(g.Rows(0).Cells(3), DataGridViewComboBoxCell).Items.Cast(Of String))
        ' A new pair given the same channel number: Enter copies input and function.
        f.ModbusMenuItem.PerformClick()
        ' Enabled by hand because PerformClick does nothing on a disabled button.
        f.plusButton.Enabled = True
        f.plusButton.PerformClick()
        PanelTests.Edit(g, 2, 0, "7")
        ' OnKeyDown is protected, so Enter is raised through reflection while row 2, made current
        ' by the edit above, is the current row.
        GetType(DataGridView).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {New KeyEventArgs(Keys.Enter)})
        Assert.Equal({"2: Input 2", "03 Read holding registers"}, Cells(g, 2, 3, 5))
        g.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Exports while no IO row exists, adds an Output and a Register row, acknowledges them,
    ''' imports the earlier file and checks both rows still show, then deletes the first.
    ''' </summary>
    <Fact>
    Public Sub AddedIoRowsAreStoredAndShownAfterImport()
        Dim f = ParameterFileUi.Ready()
        Dim path = ParameterFileUi.NewFile("io.txt")
        f.dtgSetAdd.Rows.Clear()
        ParameterFileUi.WithFile(path, Sub() f.ExportCsvMenuItem.PerformClick())
        Dim g = f.dtgsvparam
        f.ScanListMenuItem.PerformClick()
        g.Rows.Clear()
        Try
            f.AddMenuItem.Enabled = True
            ' Each array is type, address and data value; column 4 takes the third entry of the
            ' type combo column.
            For Each r In {({"Output", "100", "5"}), ({"Register", "200", "7"})}
                f.AddMenuItem.PerformClick()
                ' The add item appends, so the new row is the last.
                Dim i = g.Rows.Count - 1
                PanelTests.Edit(g, i, 1, r(0))
                PanelTests.Edit(g, i, 3, r(1))
                PanelTests.Edit(g, i, 4, CStr(f.typeComboColumn.Items(2)))
                PanelTests.Edit(g, i, 5, r(2))
            Next
            f.InfoGrid.Rows.Clear()
            f.AckMenuItem.PerformClick()
            Assert.Equal("", ParameterFileUi.Messages(f))
            ' Acknowledge stores the rows into IoInRows in grid order.
            Assert.Equal({100, 200}, {AppState.IoInRows(0).Address, AppState.IoInRows(1).Address})
            f.DataUploadMenuItem.PerformClick()
            g.Rows.Clear()
            ParameterFileUi.Import(f, path)
            Assert.Equal({"Output", "100", CStr(f.typeComboColumn.Items(2)), "5"}, Cells(g, 0, 1, 3, 4, 5))
            Assert.Equal({"Register", "200", "7"}, Cells(g, 1, 1, 3, 5))
            ' Deleting the first of the two rows moves the second one's record up and clears the one after it.
            f.ScanListMenuItem.PerformClick()
            UploadTargetTests.SelectRow(g, 0, 1)
            ' Answers the delete's question with Yes.
            UiTest.AnswerNext("Yes")
            f.DeleteMenu.PerformClick()
            Assert.Equal({200, 0}, {AppState.IoInRows(0).Address, AppState.IoInRows(1).Address})
            Assert.Equal({"Register"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)))
        Finally
            ' IoInRows is shared, so it is cleared for later tests even when an assertion fails.
            Array.Clear(AppState.IoInRows, 0, AppState.IoInRows.Length)
            g.Rows.Clear()
        End Try
    End Sub
End Class
