Imports ParameterManager
Imports Resources

''' <summary>Helpers of the parameter check and file tests: a state that passes the check, messages, and answers for modal windows.</summary>
Module ParameterFileUi
    Public ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "parameterfiles")

    ''' <summary>Second extension without mail, error log on, data upload view (Export/Import enabled, no upload target).</summary>
    Public Function Ready() As frmMain
        ' StartMain hands back the same default form on every call, so each test inherits what
        ' earlier tests left, and these steps overwrite the settings the check reads.
        Dim f = UiTest.StartMain()
        IO.Directory.CreateDirectory(Dir)
        f.DataUploadMenuItem.PerformClick()
        Core.AppState.AnalogParameterType = 0
        ' The notify row sits five rows past the first template block; putting the mail option
        ' there instead makes the check warn MailBothWarn.
        f.dtgpartamodel.Rows(Core.FormTemplates.RowCount + 5).Cells(2).Value = UiStrings.NotifyNoneOption
        f.errLogCheckBox.Checked = True
        Return f
    End Function

    ''' <summary>A path in Dir where no file stands yet.</summary>
    Public Function NewFile(ByVal name As String) As String
        Dim path = IO.Path.Combine(Dir, name)
        ' File.Delete does nothing when the file is absent but throws when the folder is missing,
        ' so Ready, which creates Dir, must run first.
        IO.File.Delete(path)
        Return path
    End Function

    ''' <summary>The form's start (its Load handler) run again: grids and catalog as a fresh start leaves them.</summary>
    Public Sub FreshStart(ByVal f As frmMain)
        ' InitializeLayout is private, so reflection invokes it as an event handler with the form
        ' as sender and empty event data.
        GetType(frmMain).GetMethod("InitializeLayout", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
    End Sub

    Public Function Messages(ByVal f As frmMain) As String
        ' Column 2 of every message row, one per line in grid order, so EndsWith checks the latest
        ' message and Contains any of them.
        Return String.Join(vbLf, f.InfoGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(2).Value)))
    End Function

    ''' <summary>Runs run; a window other than the main form that opens meanwhile (a modal one) is handed to act.</summary>
    Public Sub WhileWindow(ByVal act As Action(Of Form), ByVal run As Action)
        ' A WinForms timer ticks on the UI thread, and a modal window's own message loop keeps
        ' dispatching its ticks while run is blocked.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim w = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) Not TypeOf x Is frmMain AndAlso x.Visible AndAlso x.Modal)
                               If w Is Nothing Then Return
                               ' Stopped before act, so act runs once; the stop after run also
                               ' ends the timer when no modal window appeared.
                               t.Stop()
                               act(w)
                           End Sub
        t.Start()
        run()
        t.Stop()
    End Sub

    ''' <summary>Runs run, answering its file dialog with this path (the editable name box, then Save or Open).</summary>
    Public Sub WithFile(ByVal path As String, ByVal run As Action)
        WhileWindow(Sub(w)
                        ' The name box is the first ComboBox with DropDown style, and the button
                        ' is found by its text; a window with neither makes First throw.
                        w.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                        w.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
                    End Sub, run)
    End Sub

    ''' <summary>One channel (a pair of rows) in the channel grid, as a user types it.</summary>
    Public Sub SetChannel(ByVal f As frmMain, ByVal no As String, ByVal comment As String)
        Dim g = f.dtgSetAdd
        ' Both rows of the channel get the same sixteen values: column 0 the channel number,
        ' column 15 the comment.
        g.Rows.Clear() : g.Rows.Add(2)
        Dim cells() As String = {no, "Modbus TCP", "LAN1", "1", "8", "01 Read coils", "", "100", "0", "0", "192.168.0.50", "502", "1", "0", "0", comment}
        For c As Integer = 0 To 15
            g.Rows(0).Cells(c).Value = cells(c) : g.Rows(1).Cells(c).Value = cells(c)
        Next
    End Sub

    Public Sub Import(ByVal f As frmMain, ByVal path As String)
        WithFile(path, Sub() f.ImportCsvMenuItem.PerformClick())
    End Sub
End Module

Public Class ParameterFileTests
    <Fact>
    Public Sub CheckShowsPassAndEnablesAddWithCommSettings()
        Dim f = ParameterFileUi.Ready()
        f.AddMenuItem.Enabled = False
        ' OtherParameterMenu opens the modal communication window; the handler picks baud index 3
        ' and a delay of 99999, then accepts.
        ParameterFileUi.WhileWindow(Sub(w)
                                 Dim c = CType(w, CommSettings)
                                 c.cmbBaudrate1.SelectedIndex = 3
                                 c.txtDelayPort0.Text = "99999"
                                 c.AcceptButton.PerformClick()
                             End Sub, Sub() f.OtherParameterMenu.PerformClick())
        f.ParameterCheckMenu.PerformClick()
        Assert.EndsWith(UiStrings.BoardOk, ParameterFileUi.Messages(f))
        Assert.True(f.AddMenuItem.Enabled)
        Assert.Equal(3, Core.AppState.BaudRate)
        ' The typed delay of 99999 is expected to be stored as 28800, not as typed.
        Assert.Equal(28800, Core.AppState.DelayPort)
    End Sub

    <Fact>
    Public Sub CheckRefusesDuplicateNetworkBadPortAndMailTwice()
        Dim f = ParameterFileUi.Ready()
        Dim g = f.dtgparmodel
        ' Each catalog group has RowCount rows, so row n is the first row of the second group: its
        ' state there and its address two rows down.
        Dim n = Core.Catalog.RowCount
        f.AddMenuItem.Enabled = False
        g.Rows(n).Cells(2).Value = Core.Catalog.GroupStates(1)
        g.Rows(n + 2).Cells(2).Value = "192.168.0.20"
        f.ParameterCheckMenu.PerformClick()
        Assert.Contains(UiStrings.DuplicateIpError, ParameterFileUi.Messages(f))
        g.Rows(n).Cells(2).Value = Core.Catalog.GroupStates(0) : g.Rows(n + 2).Cells(2).Value = "192.168.1.10"
        g.Rows(7).Cells(2).Value = "70000"
        f.ParameterCheckMenu.PerformClick()
        Assert.Contains(UiStrings.PrinterPortError, ParameterFileUi.Messages(f))
        g.Rows(7).Cells(2).Value = "102"
        ' After the address and port are put back, only the mail option is left for the check to
        ' refuse, and BoardOk must not appear.
        f.dtgpartamodel.Rows(Core.FormTemplates.RowCount + 5).Cells(2).Value = UiStrings.NotifyMailOption
        f.ParameterCheckMenu.PerformClick()
        Assert.Contains(UiStrings.MailBothWarn, ParameterFileUi.Messages(f))
        Assert.DoesNotContain(UiStrings.BoardOk, ParameterFileUi.Messages(f))
    End Sub

    <Fact>
    Public Sub ExportWritesChannelsAndSaveOverwrites()
        Dim f = ParameterFileUi.Ready()
        Dim path = ParameterFileUi.NewFile("export.txt")
        ParameterFileUi.SetChannel(f, "7", "pump")
        ParameterFileUi.WithFile(path, Sub() f.ExportCsvMenuItem.PerformClick())
        Dim lines = IO.File.ReadAllLines(path)
        ' The channel line is found by its trailing comment; the assertion pins its leading
        ' fields, starting with 1 and the channel number 7.
        Assert.StartsWith("1,7,6,1,1,8,1,", lines.First(Function(l) l.EndsWith(",pump")))
        f.dtgparmodel.Rows(2).Cells(2).Value = "192.168.0.11"
        ' Save writes to the file the export chose, with no file dialog; the window it opens is
        ' closed, and the new address must show up as net1.ip there.
        ParameterFileUi.WhileWindow(Sub(w) w.Close(), Sub() f.SaveMenuItem.PerformClick())
        Assert.Contains("net1.ip=192.168.0.11", IO.File.ReadAllLines(path))
        Assert.EndsWith(UiStrings.clsExpFinl & "export.txt", ParameterFileUi.Messages(f))
        f.dtgSetAdd.Rows.Clear()
    End Sub

    <Fact>
    Public Sub OpenShowsSettingsWindowOnce()
        Dim f = UiTest.StartMain()
        f.OpenMenuItem.PerformClick()
        f.OpenMenuItem.PerformClick()
        Application.DoEvents()
        Assert.Single(Application.OpenForms.OfType(Of SettingsWindow)().Where(Function(w) w.Visible))
        My.MyProject.Forms.SettingsWindow.Close()
    End Sub

    <Fact>
    Public Sub ImportAfterFreshStartShowsSavedValues()
        Dim f = ParameterFileUi.Ready()
        Dim path = ParameterFileUi.NewFile("saved.txt")
        f.dtgparmodel.Rows(2).Cells(2).Value = "192.168.0.77"
        ' Row 3 × RowCount + 9 lies in the fourth catalog group, so the round trip is checked
        ' beyond the first group too.
        f.dtgparmodel.Rows(3 * Core.Catalog.RowCount + 9).Cells(2).Value = "602"
        ParameterFileUi.SetChannel(f, "9", "fan")
        Dim g = f.dtgSetAdd
        ParameterFileUi.WithFile(path, Sub() f.ExportCsvMenuItem.PerformClick())
        ParameterFileUi.FreshStart(f)
        g.Rows.Clear()
        Assert.Equal("192.168.0.10", f.dtgparmodel.Rows(2).Cells(2).Value)
        ParameterFileUi.Import(f, path)
        Assert.Equal("192.168.0.77", f.dtgparmodel.Rows(2).Cells(2).Value)
        Assert.Equal("602", CStr(f.dtgparmodel.Rows(3 * Core.Catalog.RowCount + 9).Cells(2).Value))
        ' Template row 0 is expected to read ExtendModes(1) after import, and the channel comment
        ' comes back with two leading spaces.
        Assert.Equal(Core.TextHelper.ExtendModes(1), f.dtgpartamodel.Rows(0).Cells(2).Value)
        Assert.Equal("9", g.Rows(0).Cells(0).Value)
        Assert.Equal("  fan", g.Rows(1).Cells(15).Value)
        g.Rows.Clear()
    End Sub

    <Fact>
    Public Sub HeaderLineAndFileWithoutHeaderKey()
        Dim f = ParameterFileUi.Ready()
        Dim path = IO.Path.Combine(ParameterFileUi.Dir, "gate7.txt")
        ' More row definitions than the row list holds fill the list, and the import goes on.
        Dim rows = Enumerable.Range(1, Core.AppState.ParamRows.Length + 1).SelectMany(Function(i) {"input." & i & ".index=1", "input." & i & ".option=2", "input." & i & ".param=3", "input." & i & ".value=v" & i})
        ' With ParamRows holding, say, 10 rows, definitions 1 to 11 are written; the last row must
        ' read v10, and the eleventh is dropped.
        IO.File.WriteAllLines(path, rows.Concat({"net1.ip=192.168.0.10", "SEQUENCE=,5,6"}))
        ' Set beforehand so the assertion shows that importing this SEQUENCE line, whose first
        ' field is empty, leaves Field2 at 42.
        Core.AppState.Sequences(0).Field2 = 42
        ' The gate name is emptied; the export header later carries gate7, which appears only in
        ' the imported file's name.
        Core.AppState.GateName = ""
        ParameterFileUi.Import(f, path)
        Assert.Equal(42, Core.AppState.Sequences(0).Field2)
        Assert.Equal("v" & Core.AppState.ParamRows.Length, Core.AppState.ParamRows.Last().Text)
        ' The empty pack name box has room to click and type in once the tool strip is laid out.
        ParameterFileUi.Ready().mainToolStrip.PerformLayout()
        ' Ready returns the same default form, so f is the form whose tool strip was just laid
        ' out.
        Assert.True(f.ToolStripTextBox.TextBox.Width > 0)
        f.ToolStripTextBox.Text = "pk"
        Dim saved = ParameterFileUi.NewFile("header.txt")
        ParameterFileUi.WithFile(saved, Sub() f.ExportCsvMenuItem.PerformClick())
        Assert.StartsWith("VERSION=2,0,pk,,gate7,V", IO.File.ReadAllLines(saved)(0))
        f.ToolStripTextBox.Text = ""
    End Sub
End Class
