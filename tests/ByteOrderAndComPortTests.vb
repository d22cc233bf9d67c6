Imports Core
Imports ParameterManager

''' <summary>A string row's byte order and the COM port option.</summary>
Public Class ByteOrderAndComPortTests
    ''' <summary>
    ''' Builds one SQL upload row of type String with byte order CDAB, acknowledges it, then reloads
    ''' the stored settings into the controls and expects the row type and the byte-order combo to
    ''' come back as set.
    ''' </summary>
    <Fact>
    Public Sub StringRowKeepsItsByteOrder()
        Dim f = UiTest.StartMain()
        f.DataUploadMenuItem.PerformClick()
        f.SqlRadioButton.PerformClick()
        f.SqlGrid.Rows.Clear()
        ' PerformClick does nothing on a disabled item, so the add item is enabled by hand.
        f.AddMenuItem.Enabled = True
        f.AddMenuItem.PerformClick()
        f.SqlGrid.Rows(0).SetValues(Nothing, AppState.RowTypes(0), "String", "", "7", "Word", "text", "col_text", AppState.statusstr(1), "3", "4", True, "")
        f.SqlStrModeComboBox.SelectedItem = "CDAB"
        f.SqlServerBox.Text = "db.local" : f.SqlDatabaseBox.Text = "plant" : f.SqlUserBox.Text = "sa" : f.SqlPasswordBox.Text = "pw"
        ' Emptied so that Messages sees only what this acknowledge reports.
        f.InfoGrid.Rows.Clear()
        f.AckMenuItem.PerformClick()
        Try
            Assert.Equal("", ParameterFileUi.Messages(f))
            AppState.AnalogEntryCount = 1
            ' LoadSettingsToControls is not public, so it is reached through reflection.
            GetType(frmMain).GetMethod("LoadSettingsToControls", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
            Assert.Equal({"String", "CDAB"}, {CStr(f.SqlGrid.Rows(0).Cells(2).Value), f.SqlStrModeComboBox.Text})
        Finally
            ' Shared state is put back so later tests start from a count of 0 and an empty SQL
            ' grid.
            AppState.AnalogEntryCount = 0
            f.SqlGrid.Rows.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub ComPortOptionShowsAndSavesItsPort()
        ' A fresh start holds the stored 11.
        Dim f = UiTest.StartMain()
        ParameterFileUi.FreshStart(f)
        ParameterFileUi.Ready()
        Dim path = ParameterFileUi.NewFile("comport.txt")
        Assert.Equal(11, Catalog.Groups(0).Entries(19).Value)
        Assert.Equal("COM1", f.dtgparmodel.Rows(19).Cells(2).Value)
        ParameterFileUi.WithFile(path, Sub() f.ExportCsvMenuItem.PerformClick())
        Assert.Contains("net1.comport=11", IO.File.ReadAllLines(path))
    End Sub
End Class
