Imports Core
Imports Resources

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>1 hides the second address column (10) of the SQL grid.</summary>
    Private AgencyView As Integer
    ''' <summary>Channel kinds whose bit number runs 0 to 7 and whose length may be odd.</summary>
    Private ReadOnly _smallRangeKinds() As Integer = {}
    ''' <summary>Input lists of the channel grid's input column, one per type (Catalog.gCfgInputsInRange).</summary>
    Private ReadOnly Property TypeLabels As List(Of String)()
        Get
            Return Catalog.gCfgInputsInRange
        End Get
    End Property

    Private Structure AddressColumn
        Public HeadingCol, HeadingDis, Tip, ToolTip As String
        Public visible As Integer
    End Structure

    Private ReadOnly Property GroupSize As Integer
        Get
            Return Catalog.RowCount
        End Get
    End Property

    ''' <summary>Header and tooltip of the address column for a device type, by its address mode.</summary>
    Private Function GetAddressColumn(ByVal type As Integer) As AddressColumn
        Return New AddressColumn With {.HeadingCol = UiStrings.AddressHeading(), .ToolTip = UiStrings.AddressTip(),
            .HeadingDis = UiStrings.AddressHeadingAlt(), .Tip = UiStrings.AddressTipAlt(), .visible = AppState.DeviceInfo(type).ProtocolMode}
    End Function

    ''' <summary>Fills TypeLabels(typeIndex): the input list that CreateDevicePrecise gives the type.</summary>
    Private Function PopulateTypeLabels(ByVal mode As Integer, ByVal typeIndex As Integer) As Integer
        Return Catalog.CreateDevicePrecise(mode, typeIndex)
    End Function

    ''' <summary>Adds a message to the message grid: column 0 the level (0 info, 1 warning, 2 error), 1 the row, 2 the text.</summary>
    Friend Sub AddInfor(ByVal level As Integer, ByVal row As Integer, ByVal text As String)
        InfoGrid.Rows.Add(level, row, text)
    End Sub

    ''' <summary>Allocates the form's working arrays; runs before the first grid is filled.</summary>
    Private Sub LoadFormData()
        ReDim _detailValues(3)
        _visibleColumnIds = {4, 5, 7, 12}
    End Sub

    ''' <summary>Level 1 keeps the user on the first panel: switching panels is refused.</summary>
    Private Sub ApplyAccessLevel(ByVal level As Integer)
        mainSplit.Enabled = (level = 0)
    End Sub

    ''' <summary>Makes the saved selection the current device type.</summary>
    Private Sub SelectEntry(ByVal entry As Integer)
        AppState.DeviceType = entry
    End Sub

    ''' <summary>Fills the grids and controls from the catalog and templates built for (group, device).</summary>
    Private Sub LoadDeviceData(ByVal group As Integer, ByVal device As Integer, ByVal allGrids As Boolean)
        ReDim _comboCells(Catalog.Groups.Sum(Function(s) s.Entries.Count()) + FormTemplates.Templates.Sum(Function(s) s.Entries.Count()))
        LoadParameterGrids()
        If Not allGrids Then Exit Sub
        For Each c As DataGridViewComboBoxColumn In New DataGridViewComboBoxColumn() {GridComboColumn4, GridComboColumn7, ComboColumn5, valueComboColumn}
            c.Items.Clear() : PopulateComboItems(c.CellTemplate)
        Next
        ' The IO grid's mode list and format columns for rows added by hand, as FillIndexedRows sets them for the rows it shows.
        Dim mode As Integer = AppState.DeviceInfo(AppState.DeviceType).ProtocolMode
        typeComboColumn.Items.Clear()
        typeComboColumn.Items.AddRange(If(mode = 0, AppState.DeviceModes(AppState.DeviceType).BasicModes, AppState.DeviceModes(AppState.DeviceType).ExtendedModes))
        modeComboColumn.Visible = (mode = 1) : unitColumn.Visible = (AppState.DeviceType = 18)
        FillIndexedRows()
        PopulateGrid()
        LoadSettingsToControls()
        LoadPrimaryDetails()
        LoadGeneralDetails()
        LoadUrlDetails()
    End Sub

    ''' <summary>View 0, before a target is chosen: the SQL panel the form starts with (InitializeLayout).</summary>
    Private Sub ShowGeneralView(ByVal sender As Object, ByVal e As EventArgs)
        ShowUploadView(0, 1, SqlPanel)
    End Sub
    Private Sub ShowDeviceView(ByVal sender As Object, ByVal e As EventArgs)
        ShowUploadView(1, 3, CustomPanel)
    End Sub
    Private Sub ShowMqttView(ByVal sender As Object, ByVal e As EventArgs)
        ShowUploadView(2, 2, MqttPanel)
    End Sub
    Private Sub ShowSqlView(ByVal sender As Object, ByVal e As EventArgs)
        ShowUploadView(3, 1, SqlPanel)
    End Sub
    Private Sub ShowUrlView(ByVal sender As Object, ByVal e As EventArgs)
        ShowUploadView(4, 4, GetUrlPanel)
    End Sub
    ''' <summary>Shows one upload target's panel; its grid is the one validation checks (AnalogParameterType).</summary>
    Private Sub ShowUploadView(ByVal mode As Integer, ByVal gridType As Integer, ByVal panel As Panel)
        ViewMode = mode
        AppState.AnalogParameterType = gridType
        SqlPanel.Visible = panel Is SqlPanel
        MqttPanel.Visible = panel Is MqttPanel
        CustomPanel.Visible = panel Is CustomPanel
        GetUrlPanel.Visible = panel Is GetUrlPanel
    End Sub

    ''' <summary>Adds a row (a pair of rows in the channel grid) to the grid of the visible panel.</summary>
    Private Sub icoAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim grid As DataGridView = Nothing
        If IoInPanel.Visible Then grid = dtgsvparam
        If DetailsPanel.Visible Then grid = dtgSetAdd
        If UploadPanel.Visible And SqlPanel.Visible Then grid = SqlGrid
        If UploadPanel.Visible And MqttPanel.Visible Then grid = GetMqttGrid()
        If UploadPanel.Visible And CustomPanel.Visible Then grid = CustomGrid
        If UploadPanel.Visible And GetUrlPanel.Visible Then grid = GetUrlGrid()
        If grid Is Nothing Then Exit Sub
        grid.Rows.Add(If(grid Is dtgSetAdd, 2, 1))
        If grid Is dtgSetAdd Then
            ' A channel pair as PopulateGrid shows it: a numbered main row, then a sub row whose
            ' offset cells belong to the main row.
            Dim n As Integer = grid.Rows.Count - 2
            AppState.ScanRows(n).OffsetFlag = 1
            grid.Rows(n).HeaderCell.Value = Format(n / 2 + 1, UiStrings.IntegerFormat()) & TextHelper.Localize(UiStrings.RowLabelText(), UiStrings.RowLabelAltText())
            grid.Rows(n + 1).HeaderCell.Value = TextHelper.Localize(UiStrings.HeaderLabelText(), UiStrings.HeaderLabelAltText())
            grid.Rows(n + 1).Cells(8).ReadOnly = True : grid.Rows(n + 1).Cells(9).ReadOnly = True
        End If
        SaveButton.Enabled = True
        AddMenuItem.Enabled = True
    End Sub

    ''' <summary>IP address and device name of network groups 0 to 2, from their IP and Ethernet-name parameters.</summary>
    Private Sub GetNetDisp(ByRef ips() As String, ByRef names() As String)
        ReDim ips(2) : ReDim names(2)
        For m As Integer = 0 To 2
            For Each p In Catalog.Groups(m).Entries
                If p.Kind = UiStrings.ScanParamIp() Then ips(m) = CStr(p.Value)
                If p.Kind = UiStrings.EthernetName() Then names(m) = Split(CStr(p.Value), UiStrings.ValueSeparator())(0)
            Next
        Next
    End Sub

    ''' <summary>Gate name of a source file: its name without folder and extension.</summary>
    Private Function GetGateName(ByVal sourcePath As String) As String
        Return IO.Path.GetFileNameWithoutExtension(sourcePath)
    End Function

    ''' <summary>Scan row i as one export line: its fields joined by ValueSeparator, the note last.</summary>
    Private Function GetScanLine(ByVal i As Integer) As String
        With AppState.ScanRows(i)
            Return String.Join(UiStrings.ValueSeparator, New Object() {.OffsetFlag, .Number, .TypeIndex, .NameIndex,
                .SubTypeIndex, .Channel, .ParamIndex, .BlockStart, .BlockEnd, .Offset, .OffsetLength, .EntryAddress,
                .EntryType, .DisplayFlag, .HighValue, .LowValue, .BufferOffset, .BufferNumber, .Comment})
        End With
    End Function

    ''' <summary>Reads a line written by GetScanLine into the channel row ScanRows(index), which PopulateGrid shows. Returns 0, or -1 for a line with too few fields.</summary>
    Private Function GetScanData(ByVal index As Integer, ByVal line As String) As Integer
        Dim f() As String = Split(line, UiStrings.ValueSeparator, 19)
        If UBound(f) < 18 Or index > UBound(AppState.ScanRows) Then Return -1
        With AppState.ScanRows(index)
            .OffsetFlag = Val(f(0)) : .Number = Val(f(1)) : .TypeIndex = Val(f(2)) : .NameIndex = Val(f(3)) : .SubTypeIndex = Val(f(4))
            .Channel = Val(f(5)) : .ParamIndex = Val(f(6)) : .BlockStart = f(7) : .BlockEnd = f(8) : .Offset = f(9)
            .OffsetLength = Val(f(10)) : .EntryAddress = f(11) : .EntryType = Val(f(12)) : .DisplayFlag = Val(f(13))
            .HighValue = Val(f(14)) : .LowValue = Val(f(15)) : .Comment = f(18)
        End With
        Return 0
    End Function

    ''' <summary>File > Import: reads a saved parameter file and shows what it holds in the grids.</summary>
    Private Sub OnImportClick(ByVal sender As Object, ByVal e As EventArgs)
        With GetOpenFileDialog()
            .FileName = UiStrings.EmptyText
            .Title = UiStrings.ImportTitle
            .Filter = UiStrings.clsBrowse1_Filter
            If .ShowDialog() <> DialogResult.OK Then Exit Sub
            AppState.SourcePath = .FileName
        End With
        Array.Clear(AppState.ScanRows, 0, AppState.ScanRows.Length)
        ParseParameterLines(New List(Of String)(IO.File.ReadAllLines(AppState.SourcePath)))
        LoadDeviceData(AppState.CurrentGroup, AppState.CurrentDevice, True)
    End Sub

    ''' <summary>Parameter > Other parameters: the communication settings that the parameter check reads.</summary>
    Private Sub ShowCommSettings(ByVal sender As Object, ByVal e As EventArgs)
        My.Forms.CommSettings.ShowDialog(Me)
    End Sub
End Class
End Namespace
