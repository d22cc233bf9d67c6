Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent has to run before any AddHandler below, because it creates every menu
    ''' item, button and grid wired here; on a control that is still Nothing, AddHandler would
    ''' throw.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' _baseTitle comes from the resources and is kept apart from the Text that
        ' InitializeComponent sets.
        _baseTitle = Resources.UiStrings.AppTitle

        ' Form
        AddHandler Load, AddressOf InitializeLayout
        ' The two Resize handlers run in the order they are attached, so CenterOverlay runs before
        ' ResizeContentPanels on every resize.
        AddHandler Resize, AddressOf CenterOverlay
        AddHandler Resize, AddressOf ResizeContentPanels
        ' FormClosed follows only if no FormClosing handler sets Cancel, so FinalizeApp runs only
        ' for a close that goes ahead.
        AddHandler FormClosing, AddressOf ConfirmClose
        AddHandler FormClosed, AddressOf FinalizeApp
        ' File
        AddHandler OpenMenuItem.Click, AddressOf OnOpenClick
        ' SaveButton is wired to the same OnSaveClick below, and AddMenuItem shares icoAdd_Click
        ' with plusButton, so menu and tool strip act alike.
        AddHandler SaveMenuItem.Click, AddressOf OnSaveClick
        AddHandler ExportCsvMenuItem.Click, AddressOf OnExportClick
        AddHandler ImportCsvMenuItem.Click, AddressOf OnImportClick
        AddHandler ExitMenuItem.Click, AddressOf ExitClick
        ' View
        AddHandler BoxInfoMenuItem.Click, AddressOf OnHomeClick
        AddHandler NetParamsMenuItem.Click, AddressOf OnEditClick
        AddHandler ComParamsMenuItem.Click, AddressOf OnReportClick
        AddHandler ScanListMenuItem.Click, AddressOf OnSummaryClick
        AddHandler ModbusMenuItem.Click, AddressOf OnDetailsClick
        AddHandler DataUploadMenuItem.Click, AddressOf OnOverviewClick
        ' Edit
        AddHandler AddMenuItem.Click, AddressOf icoAdd_Click
        AddHandler AckMenuItem.Click, AddressOf OnRefreshClick
        AddHandler RepairCellsMenuItem.Click, AddressOf CopyCellToAllRows
        AddHandler DeleteMenu.Click, AddressOf OnDeleteClick
        AddHandler DeleteCurrentDeviceMenu.Click, AddressOf DeleteRowsByKey
        AddHandler ClearMenu.Click, AddressOf ClearAllGrids
        AddHandler OpenTagFileMenu.Click, AddressOf OpenTagFile_Click
        ' Parameter
        AddHandler ParameterCheckMenu.Click, AddressOf HandleRefreshRequest
        AddHandler OtherParameterMenu.Click, AddressOf ShowCommSettings
        AddHandler UploadMenu.Click, AddressOf ShowUpload_Click
        ' Tool strip
        AddHandler SaveButton.Click, AddressOf OnSaveClick
        AddHandler plusButton.Click, AddressOf icoAdd_Click
        AddHandler moveUpButton.Click, AddressOf MoveSelectedRowUp_Click
        ' One click on IconDataCheck runs all four Link handlers, first to fourth, in this order.
        AddHandler IconDataCheck.Click, AddressOf LinkFirstGridRow_Click
        AddHandler IconDataCheck.Click, AddressOf LinkSecondGridRow_Click
        AddHandler IconDataCheck.Click, AddressOf LinkThirdGridRow_Click
        AddHandler IconDataCheck.Click, AddressOf LinkFourthGridRow_Click
        ' Files to and from the box
        AddHandler mqttCaFileButton.Click, AddressOf OnBrowseFileClick
        AddHandler mqttCaClearButton.Click, AddressOf OnClearFolderClick
        AddHandler UrlDownCaButton.Click, AddressOf OnBrowseImportClick
        AddHandler UrlClearCaButton.Click, AddressOf OnClearFolderClick2
        AddHandler UrlSerDownCaButton.Click, AddressOf OnBrowseImportAltClick
        AddHandler UrlSerClearCaButton.Click, AddressOf OnClearAltFolderClick
        ' smbModeComboBox is a DropDownList with five modes, and SelectedIndexChanged also fires
        ' when code sets SelectedIndex, not only on a user's pick.
        AddHandler smbModeComboBox.SelectedIndexChanged, AddressOf UpdateColumnsForMode
        ' Parameter grid
        AddHandler dtgparmodel.CellClick, AddressOf OnPrimaryGridCellClick
        AddHandler dtgparmodel.CellBeginEdit, AddressOf ValidateCellEdit
        AddHandler dtgparmodel.CellContentClick, AddressOf HandleCellContentClick
        ' Mono raises no content click on a combo cell, so a chosen state applies when its edit ends.
        AddHandler dtgparmodel.CellEndEdit, AddressOf HandleCellContentClick
        ' Template grid
        AddHandler dtgpartamodel.CellClick, AddressOf OnSecondaryGridCellClick
        ' Both CellClick handlers run for each click, OnSecondaryGridCellClick first.
        AddHandler dtgpartamodel.CellClick, AddressOf OnPageCellClick
        AddHandler dtgpartamodel.CellBeginEdit, AddressOf HandleCellValidatingClear
        ' As in the parameter grid, a chosen state applies when its edit ends.
        AddHandler dtgpartamodel.CellEndEdit, AddressOf OnPageCellClick
        ' IO grid (the advanced list). The value handlers read the current cell, so they follow the
        ' user's edits (CellEndEdit) and not the values code writes.
        AddHandler dtgsvparam.CellBeginEdit, AddressOf ResetCellBackColor
        AddHandler dtgsvparam.CellClick, AddressOf OnCellClickClearSelection
        AddHandler dtgsvparam.CellEndEdit, AddressOf MapCellValueFromLookup
        ' Channel grid
        AddHandler dtgSetAdd.CellBeginEdit, AddressOf CommitCellEdit
        AddHandler dtgSetAdd.CellEndEdit, AddressOf OnCellValueChanged
        AddHandler dtgSetAdd.CellClick, AddressOf OnCellClickShowDialog
        AddHandler dtgSetAdd.CellDoubleClick, AddressOf OnCellDoubleClickAddEntry
        ' Mono raises no cell double-click on a grid without rows.
        AddHandler dtgSetAdd.DoubleClick, Sub(s, a) If dtgSetAdd.Rows.Count <= 0 Then OnCellDoubleClickAddEntry(s, Nothing)
        AddHandler dtgSetAdd.KeyDown, AddressOf OnEnterKeyDuplicateRow
        ' Upload targets
        AddHandler SqlRadioButton.Click, AddressOf ShowSqlView
        AddHandler MqttRadioButton.Click, AddressOf ShowMqttView
        AddHandler CustomRadioButton.Click, AddressOf ShowDeviceView
        AddHandler urlRadioButton.Click, AddressOf ShowUrlView
        ' Upload target grids
        AddHandler SqlGrid.CellClick, AddressOf OnGridCellClick
        AddHandler SqlGrid.CellBeginEdit, AddressOf OnGridCellBeginEdit
        AddHandler SqlGrid.CellEnter, AddressOf OnGridCellEnter
        AddHandler mqttGrid.CellClick, AddressOf HandleGridCellClick
        AddHandler mqttGrid.CellBeginEdit, AddressOf SetGridCellFontLarge
        AddHandler mqttGrid.CellEndEdit, AddressOf RefreshGridAfterEdit
        AddHandler CustomGrid.CellClick, AddressOf HandleDetailCellClick
        AddHandler CustomGrid.CellBeginEdit, AddressOf SetDetailCellFontLarge
        AddHandler CustomGrid.CellEndEdit, AddressOf RefreshDetailAfterEdit
        AddHandler urlGrid.CellClick, AddressOf OnGridCellClick2
        AddHandler urlGrid.CellBeginEdit, AddressOf OnGridEditingStarted
        AddHandler urlGrid.CellContentClick, AddressOf OnGridCellContentClick
        ' InfoGrid and alarmGrid are left out. Only rows added from here on are watched, and
        ' InitializeComponent adds none.
        For Each g As DataGridView In New DataGridView() {dtgsvparam, dtgparmodel, dtgpartamodel, dtgSetAdd, SqlGrid, mqttGrid, CustomGrid, urlGrid}
            AddHandler g.RowsAdded, AddressOf DropReplacedCells
        Next
    End Sub

    ''' <summary>
    ''' Mono's Rows(i).Cells(n) = cell inserts the new cell before the old one instead of replacing
    ''' it, shifting the row's later cells; the old cell is dropped here so the assignment replaces.
    ''' </summary>
    Private Sub DropReplacedCells(ByVal sender As Object, ByVal e As DataGridViewRowsAddedEventArgs)
        Dim g As DataGridView = DirectCast(sender, DataGridView)
        ' A RowsAdded event can cover several rows; for example, RowIndex 3 with RowCount 2
        ' watches rows 3 and 4.
        For r As Integer = e.RowIndex To e.RowIndex + e.RowCount - 1
            Dim cells As DataGridViewCellCollection = g.Rows(r).Cells
            ' Each row gets its own handler, which captures that row's cell collection and its
            ' grid.
            AddHandler cells.CollectionChanged, Sub(s, a)
                                                    ' Adds that leave the count at or below ColumnCount
                                                    ' pass through as the row is being built. For
                                                    ' example, with 16 columns, assigning column 4 of a
                                                    ' full row gives 17 cells, and that counts as a
                                                    ' replacement.
                                                    If a.Action <> System.ComponentModel.CollectionChangeAction.Add OrElse cells.Count <= g.ColumnCount Then Exit Sub
                                                    ' The new cell sits at its ColumnIndex n, and the
                                                    ' cell it replaces has been pushed to n + 1.
                                                    Dim n As Integer = DirectCast(a.Element, DataGridViewCell).ColumnIndex
                                                    Dim old As DataGridViewCell = cells(n + 1)
                                                    ' Removing the old cell brings the count back to
                                                    ' ColumnCount, and every later cell returns to its
                                                    ' column. This is a Remove action, so the handler
                                                    ' exits on it instead of running again.
                                                    cells.RemoveAt(n + 1)
                                                    ' If the dropped cell was the current one, the new
                                                    ' cell in its slot becomes current, so the grid does
                                                    ' not keep a removed cell as current.
                                                    If g.CurrentCell Is old Then g.CurrentCell = cells(n)
                                                End Sub
        Next
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        ' Menu strip
        Me.AppMenuStrip = New MenuStrip()
        Me.FilesMenuItem = New ToolStripMenuItem("&File") : Me.OpenMenuItem = New ToolStripMenuItem("&Open...")
        Me.NewMenuItem = New ToolStripMenuItem("&New") : Me.SaveMenuItem = New ToolStripMenuItem("&Save")
        Me.MenuSeparator2 = New ToolStripSeparator() : Me.FindGate2MenuItem = New ToolStripMenuItem("Find gateway")
        Me.IncExcSeparator = New ToolStripSeparator() : Me.ExportCsvMenuItem = New ToolStripMenuItem("&Export...")
        Me.ImportCsvMenuItem = New ToolStripMenuItem("&Import...") : Me.MenuSeparator4 = New ToolStripSeparator()
        Me.ExitMenuItem = New ToolStripMenuItem("E&xit")
        Me.ViewMenuItem = New ToolStripMenuItem("&View") : Me.BoxInfoMenuItem = New ToolStripMenuItem("Box information")
        Me.MenuSeparator5 = New ToolStripSeparator() : Me.NetParamsMenuItem = New ToolStripMenuItem("Network parameters")
        Me.ComParamsMenuItem = New ToolStripMenuItem("Communication parameters") : Me.MenuSeparatorMfl1 = New ToolStripSeparator()
        Me.ModbusMenuItem = New ToolStripMenuItem("Modbus channels") : Me.MenuSeparator23 = New ToolStripSeparator()
        Me.DataUploadMenuItem = New ToolStripMenuItem("Data upload") : Me.ScanListMenuItem = New ToolStripMenuItem("Scan list")
        Me.EditMenuItem = New ToolStripMenuItem("&Edit") : Me.AddMenuItem = New ToolStripMenuItem("&Add")
        Me.AckMenuItem = New ToolStripMenuItem("Apply changes") : Me.RepairCellsMenuItem = New ToolStripMenuItem("Copy cell to all rows")
        Me.RepairCellsMenu = New ToolStripMenuItem("Repair cells") : Me.SeparatorTwenty = New ToolStripSeparator()
        Me.DeleteMenu = New ToolStripMenuItem("&Delete") : Me.DeleteCurrentDeviceMenu = New ToolStripMenuItem("Delete rows with this index")
        Me.ClearMenu = New ToolStripMenuItem("Clear all") : Me.SeparatorTwo = New ToolStripSeparator()
        Me.OpenTagFileMenu = New ToolStripMenuItem("Open tag file...") : Me.BrowseOpcMenu = New ToolStripMenuItem("Browse OPC")
        Me.ParameterMenu = New ToolStripMenuItem("&Parameter") : Me.UploadMenu = New ToolStripMenuItem("Upload...")
        Me.ParameterCheckMenu = New ToolStripMenuItem("Check parameters") : Me.DownloadMenu = New ToolStripMenuItem("Download")
        Me.SeparatorTwentyTwo = New ToolStripSeparator() : Me.ClientVpnMenu = New ToolStripMenuItem("Client VPN")
        Me.CalibrateTimeMenu = New ToolStripMenuItem("Calibrate time") : Me.TransferBufferMenu = New ToolStripMenuItem("Transfer buffer")
        Me.OtherParameterMenu = New ToolStripMenuItem("Other parameters")
        Me.ToolMenu = New ToolStripMenuItem("&Tool") : Me.CommTestMenu = New ToolStripMenuItem("Communication test")
        Me.SeparatorSeven = New ToolStripSeparator() : Me.RestartMenu = New ToolStripMenuItem("Restart")
        Me.SeparatorEight = New ToolStripSeparator() : Me.FindGateMenu = New ToolStripMenuItem("Find gateway")
        Me.FindDeviceMenu = New ToolStripMenuItem("Find device") : Me.SeparatorSixteen = New ToolStripSeparator()
        Me.FindDataMenu = New ToolStripMenuItem("Find data") : Me.SeparatorSeventeen = New ToolStripSeparator()
        Me.IgtDataMenu = New ToolStripMenuItem("IGT data") : Me.MenuSeparator11 = New ToolStripSeparator()
        Me.MenuFtpSwitch = New ToolStripMenuItem("FTP switch") : Me.MenuReboot = New ToolStripMenuItem("Reboot")
        Me.MenuRestore = New ToolStripMenuItem("Restore")
        Me.ScriptMenu = New ToolStripMenuItem("&Script") : Me.ScriptDownloadMenu = New ToolStripMenuItem("Download script")
        Me.ScriptLoadMenu = New ToolStripMenuItem("Load script") : Me.ScriptLogMenu = New ToolStripMenuItem("Script log")
        Me.SeparatorFive = New ToolStripSeparator() : Me.ScriptManualMenu = New ToolStripMenuItem("Script manual")
        Me.ScriptGuideMenu = New ToolStripMenuItem("Script guide")
        Me.HelpMenu = New ToolStripMenuItem("&Help") : Me.QuickUploadMenu = New ToolStripMenuItem("Quick upload")
        Me.UploadParameterMenu = New ToolStripMenuItem("Upload parameters") : Me.ModifyParameterMenu = New ToolStripMenuItem("Modify parameters")
        Me.MenuItemNine = New ToolStripMenuItem("Download parameters") : Me.RestartGatewayTestMenu = New ToolStripMenuItem("Restart gateway test")
        Me.RelatedFunctionTestMenu = New ToolStripMenuItem("Related function test") : Me.SeparatorTwelve = New ToolStripSeparator()
        Me.SystemUpdateMenu = New ToolStripMenuItem("System update") : Me.RestoreMenu = New ToolStripMenuItem("Restore")
        Me.MenuHelpAboutSeparator = New ToolStripSeparator() : Me.MenuLanguage = New ToolStripMenuItem("Language")
        Me.MenuHelpAbout = New ToolStripMenuItem("About")
        ' Tool strip and status strip
        Me.mainToolStrip = New ToolStrip() : Me.SaveButton = New ToolStripButton("Save") : Me.plusButton = New ToolStripButton("Add")
        Me.IconDataCheck = New ToolStripButton("Read value") : Me.MoveToolSeparator = New ToolStripSeparator()
        Me.moveUpButton = New ToolStripButton("Up") : Me.moveDownButton = New ToolStripButton("Down")
        Me.ToolStripTextBox = New System.Windows.Forms.ToolStripTextBox() : Me.cboMoveWriteList = New ToolStripComboBox()
        Me.mainStatusStrip = New StatusStrip() : Me.statusLabel = New ToolStripStatusLabel() : Me.extraStatusLabel = New ToolStripStatusLabel()
        Me.boxIdStatusLabel = New ToolStripStatusLabel() : Me.boxIpStatusLabel = New ToolStripStatusLabel() : Me.serialStatusLabel = New ToolStripStatusLabel()
        ' Containers
        Me.mainSplit = New SplitContainer() : Me.HomePanel = New Panel() : Me.setupTablePanel = New TableLayoutPanel()
        Me.IoInPanel = New Panel() : Me.EditPanel = New Panel() : Me.ReportPanel = New Panel() : Me.DetailsPanel = New Panel()
        Me.UploadPanel = New Panel() : Me.protocolGroupBox = New GroupBox() : Me.SqlPanel = New Panel() : Me.MqttPanel = New Panel()
        Me.CustomPanel = New Panel() : Me.urlPanel = New Panel() : Me.binSendPanel = New Panel() : Me.lowerPanel = New Panel() : Me.alarmsPanel = New Panel()
        Me.setupTablePanel.SuspendLayout() : Me.mainSplit.SuspendLayout() : Me.SuspendLayout()
        ' Grids
        Me.dtgsvparam = New DataGridView() : Me.dtgparmodel = New DataGridView()
        Me.dtgpartamodel = New DataGridView() : Me.dtgSetAdd = New DataGridView() : Me.SqlGrid = New DataGridView()
        Me.mqttGrid = New DataGridView() : Me.CustomGrid = New DataGridView() : Me.urlGrid = New DataGridView()
        Me.InfoGrid = New DataGridView() : Me.alarmGrid = New DataGridView()
        ' Grid columns
        Me.firstImageColumn = New DataGridViewImageColumn() : Me.secondTextColumn = New DataGridViewTextBoxColumn() : Me.thirdTextColumn = New DataGridViewTextBoxColumn()
        Me.secondImageColumn = New DataGridViewImageColumn() : Me.thirdTextBoxColumn = New DataGridViewTextBoxColumn() : Me.fourthTextBoxColumn = New DataGridViewTextBoxColumn()
        Me.nameColumn = New DataGridViewTextBoxColumn() : Me.imageComboColumn = New DataGridViewComboBoxColumn() : Me.valueColumn = New DataGridViewTextBoxColumn()
        Me.detailColumn = New DataGridViewTextBoxColumn() : Me.typeComboColumn = New DataGridViewComboBoxColumn() : Me.indexColumn = New DataGridViewTextBoxColumn()
        Me.modeComboColumn = New DataGridViewComboBoxColumn() : Me.unitColumn = New DataGridViewTextBoxColumn()
        Me.Column12 = New DataGridViewTextBoxColumn() : Me.ComboColumn1 = New DataGridViewComboBoxColumn() : Me.ComboColumn7 = New DataGridViewComboBoxColumn()
        Me.ComboColumn8 = New DataGridViewComboBoxColumn() : Me.TextColumn2 = New DataGridViewTextBoxColumn() : Me.Column8Combo = New DataGridViewComboBoxColumn()
        Me.Column9 = New DataGridViewTextBoxColumn() : Me.Column10 = New DataGridViewTextBoxColumn() : Me.Column11 = New DataGridViewTextBoxColumn()
        Me.TextColumn9 = New DataGridViewTextBoxColumn() : Me.Column18 = New DataGridViewTextBoxColumn() : Me.Column19 = New DataGridViewTextBoxColumn()
        Me.Column20 = New DataGridViewTextBoxColumn() : Me.Column21 = New DataGridViewTextBoxColumn() : Me.Column22 = New DataGridViewTextBoxColumn()
        Me.Column24 = New DataGridViewTextBoxColumn()
        Me.GridColumn30 = New DataGridViewTextBoxColumn() : Me.GridComboColumn3 = New DataGridViewComboBoxColumn() : Me.GridComboColumn4 = New DataGridViewComboBoxColumn()
        Me.GridColumn14 = New DataGridViewTextBoxColumn() : Me.GridTextColumn10 = New DataGridViewTextBoxColumn() : Me.GridComboColumn16 = New DataGridViewComboBoxColumn()
        Me.GridTextColumn11 = New DataGridViewTextBoxColumn() : Me.GridTextColumn24 = New DataGridViewTextBoxColumn() : Me.GridComboColumn26 = New DataGridViewComboBoxColumn()
        Me.GridTextColumn29 = New DataGridViewTextBoxColumn() : Me.GridTextColumn14 = New DataGridViewTextBoxColumn() : Me.GridCheckColumn1 = New DataGridViewCheckBoxColumn()
        Me.GridTextColumn17 = New DataGridViewTextBoxColumn()
        Me.GridColumn27 = New DataGridViewTextBoxColumn() : Me.GridComboColumn6 = New DataGridViewComboBoxColumn() : Me.GridTextColumn18 = New DataGridViewTextBoxColumn()
        Me.GridTextColumn19 = New DataGridViewTextBoxColumn() : Me.GridComboColumn7 = New DataGridViewComboBoxColumn() : Me.GridColumn28 = New DataGridViewTextBoxColumn()
        Me.GridColumn33 = New DataGridViewTextBoxColumn() : Me.GridComboColumn17 = New DataGridViewComboBoxColumn() : Me.scopeComboColumn = New DataGridViewComboBoxColumn()
        Me.bodyTextColumn = New DataGridViewTextBoxColumn() : Me.GridCheckColumn8 = New DataGridViewCheckBoxColumn() : Me.GridColumn31 = New DataGridViewTextBoxColumn()
        Me.TextColumn12 = New DataGridViewTextBoxColumn() : Me.Column13 = New DataGridViewComboBoxColumn() : Me.ComboColumn5 = New DataGridViewComboBoxColumn()
        Me.TextColumn13 = New DataGridViewTextBoxColumn() : Me.TextColumn15 = New DataGridViewTextBoxColumn() : Me.ComboColumn9 = New DataGridViewComboBoxColumn()
        Me.Column23 = New DataGridViewComboBoxColumn() : Me.Column25 = New DataGridViewTextBoxColumn() : Me.ComboColumn10 = New DataGridViewComboBoxColumn()
        Me.TextColumn25 = New DataGridViewTextBoxColumn() : Me.CheckColumn2 = New DataGridViewCheckBoxColumn() : Me.TextColumn31 = New DataGridViewTextBoxColumn()
        Me.paramTextColumn = New DataGridViewTextBoxColumn() : Me.paramComboColumn = New DataGridViewComboBoxColumn() : Me.valueTextColumn = New DataGridViewTextBoxColumn()
        Me.valueComboColumn = New DataGridViewComboBoxColumn() : Me.optionTextColumn = New DataGridViewTextBoxColumn() : Me.optionTextColumnB = New DataGridViewTextBoxColumn()
        Me.eventComboColumn = New DataGridViewComboBoxColumn() : Me.actionComboColumn = New DataGridViewComboBoxColumn() : Me.timeoutTextColumn = New DataGridViewTextBoxColumn()
        Me.retryTextColumn = New DataGridViewTextBoxColumn() : Me.enabledCheckColumn = New DataGridViewCheckBoxColumn() : Me.headerTextColumn = New DataGridViewTextBoxColumn()
        ' Inputs
        Me.deviceNameLabel = New Label() : Me.SqlRadioButton = New RadioButton() : Me.MqttRadioButton = New RadioButton()
        Me.CustomRadioButton = New RadioButton() : Me.urlRadioButton = New RadioButton()
        Me.boxType12Button = New Button() : Me.boxType13Button = New Button() : Me.downBoxButton = New Button()
        Me.sqlSoftLabel = New Label() : Me.sqlDbTypeComboBox = New ComboBox() : Me.SqlServerBox = New TextBox() : Me.sqlNetPortLabel = New Label()
        Me.SqlPortBox = New TextBox() : Me.SqlDatabaseBox = New TextBox() : Me.SqlUserBox = New TextBox() : Me.SqlPasswordBox = New TextBox()
        Me.mysqlPeriodBox = New TextBox() : Me.SqlAutoColumnCheckBox = New CheckBox() : Me.sqlAutoByKeyCheckBox = New CheckBox()
        Me.sqlIpAddr2Label = New Label() : Me.sqlServer2Box = New TextBox() : Me.sqlNetPort2Label = New Label() : Me.sqlPort2Box = New TextBox()
        Me.sqlUser2Label = New Label() : Me.sqlUser2Box = New TextBox() : Me.sqlPassword2Label = New Label() : Me.sqlKey2Box = New TextBox()
        Me.sqlStrOrderLabel = New Label() : Me.sqlStrModeComboBox = New ComboBox()
        Me.mqBrokerLabel = New Label() : Me.mqttBrokerComboBox = New ComboBox() : Me.mqPortLabel = New Label() : Me.mqttPortBox = New TextBox()
        Me.mqIdLabel = New Label() : Me.mqttClientIdBox = New TextBox() : Me.mqUserLabel = New Label() : Me.mqttUserNameBox = New TextBox()
        Me.mqPasswordLabel = New Label() : Me.mqttPasswordBox = New TextBox() : Me.mqttCaFileCaption = New Label() : Me.mqttCaFileButton = New Button()
        Me.mqttCaClearButton = New Button() : Me.mqttAcLabel = New Label() : Me.mqttQosComboBox = New ComboBox() : Me.mqttRetainComboBox = New ComboBox()
        Me.mqttSectionLabel = New Label() : Me.mqttClearSessionComboBox = New ComboBox() : Me.mqPeriodLabel = New Label() : Me.MqttKeepAliveBox = New TextBox()
        Me.mqttPingBrokerCheckBox = New CheckBox() : Me.mqStrOrderLabel = New Label() : Me.mqttStrModeComboBox = New ComboBox()
        Me.smbProtLabel = New Label() : Me.smbModeComboBox = New ComboBox() : Me.smbPeriodBox = New TextBox() : Me.smbSendLabel = New Label()
        Me.sendExWordCheckBox = New CheckBox() : Me.sendExByteCheckBox = New CheckBox() : Me.smbRecvLabel = New Label() : Me.readExWordCheckBox = New CheckBox()
        Me.readExByteCheckBox = New CheckBox() : Me.errLogCheckBox = New CheckBox()
        Me.smbListBox = New TextBox() : Me.smbDefaultValueBox = New TextBox() : Me.smbUnitBox = New TextBox()
        Me.urlAddrNameLabel = New Label() : Me.urlAddrNameComboBox = New ComboBox() : Me.urlCommandLabel = New Label() : Me.urlPostPutComboBox = New ComboBox()
        Me.urlCertificateLabel = New Label() : Me.urlSslComboBox = New ComboBox() : Me.UrlDownCaButton = New Button() : Me.UrlClearCaButton = New Button()
        Me.UrlSerDownCaButton = New Button() : Me.UrlSerClearCaButton = New Button() : Me.urlRecvTimeCaption = New Label() : Me.recvTimeBox = New TextBox()
        Me.urlRecvWaitLabel = New Label() : Me.urlPeriodPortLabel = New Label() : Me.urlPeriodPortBox = New TextBox() : Me.urlModeLabel = New Label()
        Me.urlSerialLineBox = New TextBox() : Me.UrlDataModeLabel = New Label() : Me.UrlDataModeCombo = New ComboBox()
        Me.urlStrOrderLabel = New Label() : Me.urlStrModeComboBox = New ComboBox()
        ' Images (blank), workers, dialogs, tool tip
        Me.imgTreeMinus = New PictureBox() With {.Image = New Bitmap(16, 16), .Visible = False}
        Me.imgTreeRight = New PictureBox() With {.Image = New Bitmap(16, 16), .Visible = False}
        Me.picStateNone = New PictureBox() With {.Image = New Bitmap(16, 16), .Visible = False}
        Me.commandWorker = New System.ComponentModel.BackgroundWorker() With {.WorkerSupportsCancellation = True}
        Me.secondWorker = New System.ComponentModel.BackgroundWorker() With {.WorkerSupportsCancellation = True}
        Me.thirdWorker = New System.ComponentModel.BackgroundWorker() With {.WorkerSupportsCancellation = True}
        Me.BrowseFileDialog = New OpenFileDialog() : Me.LoadFileDialog = New OpenFileDialog() : Me.importFileDialog = New OpenFileDialog()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.typesToolTip = New ToolTip(Me.components)

        Dim put = Sub(parent As Control, c As Control, x As Integer, y As Integer, w As Integer, caption As String)
                      c.SetBounds(x, y, w, c.Height)
                      If caption IsNot Nothing Then c.Text = caption
                      parent.Controls.Add(c)
                  End Sub
        Dim cols = Sub(g As DataGridView, headers As String, list As DataGridViewColumn())
                       Dim h() As String = headers.Split("|"c)
                       For i As Integer = 0 To list.Length - 1
                           list(i).HeaderText = h(i)
                       Next
                       g.Columns.AddRange(list)
                       g.AllowUserToAddRows = False
                   End Sub
        Dim subMenu = Sub(owner As ToolStripMenuItem, list As ToolStripItem()) owner.DropDownItems.AddRange(list)

        ' AppMenuStrip
        subMenu(FilesMenuItem, New ToolStripItem() {OpenMenuItem, NewMenuItem, SaveMenuItem, MenuSeparator2, FindGate2MenuItem, IncExcSeparator, ExportCsvMenuItem, ImportCsvMenuItem, MenuSeparator4, ExitMenuItem})
        subMenu(ViewMenuItem, New ToolStripItem() {BoxInfoMenuItem, MenuSeparator5, NetParamsMenuItem, ComParamsMenuItem, MenuSeparatorMfl1, ModbusMenuItem, MenuSeparator23, DataUploadMenuItem, ScanListMenuItem})
        subMenu(EditMenuItem, New ToolStripItem() {AddMenuItem, AckMenuItem, RepairCellsMenuItem, RepairCellsMenu, SeparatorTwenty, DeleteMenu, DeleteCurrentDeviceMenu, ClearMenu, SeparatorTwo, OpenTagFileMenu, BrowseOpcMenu})
        subMenu(ParameterMenu, New ToolStripItem() {UploadMenu, ParameterCheckMenu, DownloadMenu, SeparatorTwentyTwo, ClientVpnMenu, CalibrateTimeMenu, TransferBufferMenu, OtherParameterMenu})
        subMenu(ToolMenu, New ToolStripItem() {CommTestMenu, SeparatorSeven, RestartMenu, SeparatorEight, FindGateMenu, FindDeviceMenu, SeparatorSixteen, FindDataMenu, SeparatorSeventeen, IgtDataMenu, MenuSeparator11, MenuFtpSwitch, MenuReboot, MenuRestore})
        subMenu(ScriptMenu, New ToolStripItem() {ScriptDownloadMenu, ScriptLoadMenu, ScriptLogMenu, SeparatorFive, ScriptManualMenu, ScriptGuideMenu})
        subMenu(HelpMenu, New ToolStripItem() {QuickUploadMenu, UploadParameterMenu, ModifyParameterMenu, MenuItemNine, RestartGatewayTestMenu, RelatedFunctionTestMenu, SeparatorTwelve, SystemUpdateMenu, RestoreMenu, MenuHelpAboutSeparator, MenuLanguage, MenuHelpAbout})
        Me.AppMenuStrip.Items.AddRange(New ToolStripItem() {FilesMenuItem, ViewMenuItem, EditMenuItem, ParameterMenu, ToolMenu, ScriptMenu, HelpMenu})
        ' Items no code serves are not shown.
        For Each item As ToolStripItem In New ToolStripItem() {NewMenuItem, FindGate2MenuItem, IncExcSeparator, RepairCellsMenu, BrowseOpcMenu, DownloadMenu, SeparatorTwentyTwo, ClientVpnMenu, CalibrateTimeMenu, TransferBufferMenu, ToolMenu, ScriptMenu, HelpMenu}
            item.Visible = False
        Next
        ' The move buttons and CSV items belong to the overview panel; the home panel shows first.
        Me.ExportCsvMenuItem.Enabled = False : Me.ImportCsvMenuItem.Enabled = False

        ' mainToolStrip
        Me.mainToolStrip.Items.AddRange(New ToolStripItem() {SaveButton, plusButton, IconDataCheck, MoveToolSeparator, moveUpButton, moveDownButton, ToolStripTextBox, cboMoveWriteList})
        Me.moveUpButton.Visible = False : Me.moveDownButton.Visible = False : Me.MoveToolSeparator.Visible = False
        Me.ToolStripTextBox.ToolTipText = "Pack name" : Me.ToolStripTextBox.TextBox.MinimumSize = New Size(120, 0)
        Me.cboMoveWriteList.Visible = False
        ' Add is enabled by a passed parameter check (RunValidation).
        Me.plusButton.Enabled = False : Me.AddMenuItem.Enabled = False
        ' mainStatusStrip: nothing writes the labels.
        Me.mainStatusStrip.Items.AddRange(New ToolStripItem() {statusLabel, extraStatusLabel, boxIdStatusLabel, boxIpStatusLabel, serialStatusLabel})
        For Each item As ToolStripItem In Me.mainStatusStrip.Items
            item.Visible = False
        Next

        ' mainSplit: view panels above, messages below
        Me.mainSplit.Orientation = Orientation.Horizontal
        Me.mainSplit.SetBounds(0, 60, 836, 466)
        Me.mainSplit.SplitterDistance = 348
        For Each p As Panel In New Panel() {HomePanel, IoInPanel, EditPanel, ReportPanel, DetailsPanel, UploadPanel}
            p.SetBounds(0, 0, 836, 348)
            p.Visible = p Is HomePanel
            Me.mainSplit.Panel1.Controls.Add(p)
        Next

        ' HomePanel: centred table; the box buttons are served by no code.
        Me.setupTablePanel.SetBounds(208, 64, 420, 220)
        Me.setupTablePanel.ColumnCount = 3 : Me.setupTablePanel.RowCount = 2
        Me.setupTablePanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100)) : Me.setupTablePanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Me.setupTablePanel.Controls.Add(boxType12Button, 0, 1) : Me.setupTablePanel.Controls.Add(boxType13Button, 1, 1) : Me.setupTablePanel.Controls.Add(downBoxButton, 2, 1)
        Me.boxType12Button.Text = "Box type 12" : Me.boxType13Button.Text = "Box type 13" : Me.downBoxButton.Text = "Download to box"
        Me.boxType12Button.Visible = False : Me.boxType13Button.Visible = False : Me.downBoxButton.Visible = False
        Me.HomePanel.Controls.Add(setupTablePanel)

        ' IoInPanel (scan list): IO grid
        cols(dtgsvparam, "No.|Type|Description|Address|Mode|Value|Format|Format no.", New DataGridViewColumn() {nameColumn, imageComboColumn, valueColumn, detailColumn, typeComboColumn, indexColumn, modeComboColumn, unitColumn})
        Me.imageComboColumn.Items.AddRange(Core.AppState.TypeNames)
        ' EditPanel (network parameters): Catalog group grid
        cols(dtgparmodel, "|Parameter|Value", New DataGridViewColumn() {firstImageColumn, secondTextColumn, thirdTextColumn})
        ' ReportPanel (communication parameters): template grid
        cols(dtgpartamodel, "|Parameter|Value", New DataGridViewColumn() {secondImageColumn, thirdTextBoxColumn, fourthTextBoxColumn})
        For Each c As DataGridViewColumn In New DataGridViewColumn() {firstImageColumn, secondImageColumn}
            c.Width = 24
        Next
        For Each c As DataGridViewColumn In New DataGridViewColumn() {secondTextColumn, thirdTextColumn, thirdTextBoxColumn, fourthTextBoxColumn}
            c.Width = 260
        Next
        ' DetailsPanel (Modbus channels): channel grid, two rows per channel, with the device name
        ' label over its top-left header corner.
        cols(dtgSetAdd, "No.|Type|Name|Input|Channel|Function|Block start|Block end|Offset|Offset length|Address|Port|Display|High|Low|Comment",
             New DataGridViewColumn() {Column12, ComboColumn1, ComboColumn7, ComboColumn8, TextColumn2, Column8Combo, Column9, Column10, Column11, TextColumn9, Column18, Column19, Column20, Column21, Column22, Column24})
        Me.ComboColumn1.Items.AddRange(Array.ConvertAll(Core.AppState.gCfgChannel, Function(c) c.Name))
        Me.ComboColumn7.Items.AddRange(Core.AppState.NameOptions)
        Me.dtgSetAdd.RowHeadersWidth = 120
        Me.dtgSetAdd.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dtgSetAdd.ColumnHeadersHeight = 46
        Me.deviceNameLabel.Text = "Device"
        Me.DetailsPanel.Controls.Add(deviceNameLabel)
        For Each g As DataGridView In New DataGridView() {dtgsvparam, dtgparmodel, dtgpartamodel, dtgSetAdd}
            g.SetBounds(0, 0, 831, 348)
        Next
        Me.IoInPanel.Controls.Add(dtgsvparam) : Me.EditPanel.Controls.Add(dtgparmodel)
        Me.ReportPanel.Controls.Add(dtgpartamodel) : Me.DetailsPanel.Controls.Add(dtgSetAdd)

        ' UploadPanel (data upload): target choice and the four target panels
        Me.protocolGroupBox.SetBounds(2, -6, 829, 44)
        put(protocolGroupBox, SqlRadioButton, 10, 16, 80, "SQL")
        put(protocolGroupBox, MqttRadioButton, 100, 16, 80, "MQTT")
        put(protocolGroupBox, CustomRadioButton, 190, 16, 110, "SMB / custom")
        put(protocolGroupBox, urlRadioButton, 310, 16, 80, "URL")
        Me.SqlRadioButton.Checked = True
        Me.UploadPanel.Controls.Add(protocolGroupBox)
        For Each p As Panel In New Panel() {SqlPanel, MqttPanel, CustomPanel, urlPanel}
            p.SetBounds(2, 40, 831, 308)
            p.Visible = p Is SqlPanel
            Me.UploadPanel.Controls.Add(p)
        Next

        ' SqlPanel
        put(SqlPanel, sqlSoftLabel, 0, 8, 70, "DB type")
        put(SqlPanel, sqlDbTypeComboBox, 70, 4, 110, Nothing)
        put(SqlPanel, New Label(), 190, 8, 70, "Server")
        put(SqlPanel, SqlServerBox, 260, 4, 140, Nothing)
        put(SqlPanel, sqlNetPortLabel, 410, 8, 45, "Port")
        put(SqlPanel, SqlPortBox, 455, 4, 60, Nothing)
        put(SqlPanel, New Label(), 525, 8, 70, "Database")
        put(SqlPanel, SqlDatabaseBox, 595, 4, 120, Nothing)
        put(SqlPanel, New Label(), 0, 36, 70, "User")
        put(SqlPanel, SqlUserBox, 70, 32, 110, Nothing)
        put(SqlPanel, New Label(), 190, 36, 70, "Password")
        put(SqlPanel, SqlPasswordBox, 260, 32, 140, Nothing)
        put(SqlPanel, New Label(), 410, 36, 45, "Period")
        put(SqlPanel, mysqlPeriodBox, 455, 32, 60, Nothing)
        put(SqlPanel, SqlAutoColumnCheckBox, 525, 32, 110, "Auto column")
        put(SqlPanel, sqlAutoByKeyCheckBox, 640, 32, 110, "Auto by key")
        put(SqlPanel, sqlIpAddr2Label, 0, 64, 70, "Server 2")
        put(SqlPanel, sqlServer2Box, 70, 60, 110, Nothing)
        put(SqlPanel, sqlNetPort2Label, 190, 64, 70, "Port 2")
        put(SqlPanel, sqlPort2Box, 260, 60, 60, Nothing)
        put(SqlPanel, sqlUser2Label, 330, 64, 50, "User 2")
        put(SqlPanel, sqlUser2Box, 380, 60, 90, Nothing)
        put(SqlPanel, sqlPassword2Label, 480, 64, 75, "Password 2")
        put(SqlPanel, sqlKey2Box, 555, 60, 90, Nothing)
        put(SqlPanel, sqlStrOrderLabel, 655, 64, 75, "String order")
        put(SqlPanel, sqlStrModeComboBox, 730, 60, 70, Nothing)
        Me.SqlPasswordBox.UseSystemPasswordChar = True : Me.sqlKey2Box.UseSystemPasswordChar = True
        Me.sqlDbTypeComboBox.Items.AddRange(New Object() {"MySQL", "SQL Server", "PostgreSQL", "Oracle"})
        Me.SqlGrid.SetBounds(2, 90, 826, 210)
        Me.SqlPanel.Controls.Add(SqlGrid)
        cols(SqlGrid, "No.|Type|Item|Address|Value|Format|Name|Column|Status|Object|Index|Enabled|Parameter",
             New DataGridViewColumn() {GridColumn30, GridComboColumn3, GridComboColumn4, GridColumn14, GridTextColumn10, GridComboColumn16, GridTextColumn11, GridTextColumn24, GridComboColumn26, GridTextColumn29, GridTextColumn14, GridCheckColumn1, GridTextColumn17})

        ' MqttPanel
        put(MqttPanel, mqBrokerLabel, 0, 8, 45, "Broker")
        put(MqttPanel, mqttBrokerComboBox, 45, 4, 120, Nothing)
        put(MqttPanel, mqPortLabel, 170, 8, 30, "Port")
        put(MqttPanel, mqttPortBox, 200, 4, 45, Nothing)
        put(MqttPanel, mqIdLabel, 250, 8, 50, "Client ID")
        put(MqttPanel, mqttClientIdBox, 300, 4, 90, Nothing)
        put(MqttPanel, mqUserLabel, 395, 8, 35, "User")
        put(MqttPanel, mqttUserNameBox, 430, 4, 80, Nothing)
        put(MqttPanel, mqPasswordLabel, 515, 8, 60, "Password")
        put(MqttPanel, mqttPasswordBox, 575, 4, 80, Nothing)
        put(MqttPanel, mqttCaFileCaption, 660, 8, 50, "CA file")
        put(MqttPanel, mqttCaFileButton, 710, 3, 60, "Upload...")
        put(MqttPanel, mqttCaClearButton, 772, 3, 55, "Clear")
        put(MqttPanel, mqttAcLabel, 0, 36, 35, "QoS")
        put(MqttPanel, mqttQosComboBox, 35, 32, 40, Nothing)
        put(MqttPanel, New Label(), 80, 36, 45, "Retain")
        put(MqttPanel, mqttRetainComboBox, 125, 32, 50, Nothing)
        put(MqttPanel, mqttSectionLabel, 180, 36, 80, "Clean session")
        put(MqttPanel, mqttClearSessionComboBox, 260, 32, 50, Nothing)
        put(MqttPanel, mqPeriodLabel, 315, 36, 65, "Keep alive")
        put(MqttPanel, MqttKeepAliveBox, 380, 32, 45, Nothing)
        put(MqttPanel, mqttPingBrokerCheckBox, 430, 32, 95, "Ping broker")
        put(MqttPanel, mqStrOrderLabel, 530, 36, 75, "String order")
        put(MqttPanel, mqttStrModeComboBox, 605, 32, 70, Nothing)
        Me.mqttPasswordBox.UseSystemPasswordChar = True
        Me.mqttBrokerComboBox.Items.Add("Auto")
        Me.mqttQosComboBox.Items.AddRange(New Object() {"0", "1", "2"})
        Me.mqttRetainComboBox.Items.AddRange(New Object() {"No", "Yes"})
        Me.mqttClearSessionComboBox.Items.AddRange(New Object() {"No", "Yes"})
        Me.mqttGrid.SetBounds(2, 65, 826, 236)
        Me.MqttPanel.Controls.Add(mqttGrid)
        cols(mqttGrid, "No.|Type|Name|Key|Item|Address|Value|Format|Status|Index|Enabled|Parameter",
             New DataGridViewColumn() {GridColumn27, GridComboColumn6, GridTextColumn18, GridTextColumn19, GridComboColumn7, GridColumn28, GridColumn33, GridComboColumn17, scopeComboColumn, bodyTextColumn, GridCheckColumn8, GridColumn31})

        ' CustomPanel (SMB / custom); binSendPanel holds the list, default value and unit boxes
        put(CustomPanel, smbProtLabel, 0, 8, 40, "Mode")
        put(CustomPanel, smbModeComboBox, 40, 4, 80, Nothing)
        put(CustomPanel, New Label(), 125, 8, 45, "Period")
        put(CustomPanel, smbPeriodBox, 170, 4, 45, Nothing)
        put(CustomPanel, smbSendLabel, 220, 8, 40, "Send")
        put(CustomPanel, sendExWordCheckBox, 260, 4, 70, "Ex word")
        put(CustomPanel, sendExByteCheckBox, 330, 4, 70, "Ex byte")
        put(CustomPanel, smbRecvLabel, 405, 8, 40, "Read")
        put(CustomPanel, readExWordCheckBox, 445, 4, 70, "Ex word")
        put(CustomPanel, readExByteCheckBox, 515, 4, 70, "Ex byte")
        put(CustomPanel, errLogCheckBox, 590, 4, 90, "Error log")
        Me.binSendPanel.SetBounds(0, 30, 826, 30)
        Me.CustomPanel.Controls.Add(binSendPanel)
        put(binSendPanel, New Label(), 0, 6, 35, "List")
        put(binSendPanel, smbListBox, 35, 2, 180, Nothing)
        put(binSendPanel, New Label(), 220, 6, 50, "Default")
        put(binSendPanel, smbDefaultValueBox, 270, 2, 80, Nothing)
        put(binSendPanel, New Label(), 355, 6, 35, "Unit")
        put(binSendPanel, smbUnitBox, 390, 2, 80, Nothing)
        Me.smbModeComboBox.Items.AddRange(New Object() {"Mode 2", "Mode 5", "Mode 7", "Mode 8", "Mode 9"})
        Me.CustomGrid.SetBounds(2, 66, 826, 237)
        Me.CustomPanel.Controls.Add(CustomGrid)
        cols(CustomGrid, "No.|Type|Item|Address|Value|Format|Data type|Name|Status|Index|Enabled|Parameter",
             New DataGridViewColumn() {TextColumn12, Column13, ComboColumn5, TextColumn13, TextColumn15, ComboColumn9, Column23, Column25, ComboColumn10, TextColumn25, CheckColumn2, TextColumn31})

        ' urlPanel
        put(urlPanel, urlAddrNameLabel, 0, 8, 55, "Address")
        put(urlPanel, urlAddrNameComboBox, 55, 4, 200, Nothing)
        put(urlPanel, urlCommandLabel, 260, 8, 60, "Command")
        put(urlPanel, urlPostPutComboBox, 320, 4, 60, Nothing)
        put(urlPanel, urlCertificateLabel, 385, 8, 35, "SSL")
        put(urlPanel, urlSslComboBox, 420, 4, 120, Nothing)
        put(urlPanel, UrlDownCaButton, 545, 3, 60, "CA file...")
        put(urlPanel, UrlClearCaButton, 607, 3, 60, "Clear CA")
        put(urlPanel, UrlSerDownCaButton, 669, 3, 80, "Server cert...")
        put(urlPanel, UrlSerClearCaButton, 751, 3, 75, "Clear cert")
        put(urlPanel, urlRecvTimeCaption, 0, 38, 75, "Receive time")
        put(urlPanel, recvTimeBox, 75, 34, 45, Nothing)
        put(urlPanel, urlRecvWaitLabel, 122, 38, 25, "ms")
        put(urlPanel, urlPeriodPortLabel, 150, 38, 45, "Period")
        put(urlPanel, urlPeriodPortBox, 195, 34, 45, Nothing)
        put(urlPanel, urlModeLabel, 245, 38, 65, "Serial line")
        put(urlPanel, urlSerialLineBox, 310, 34, 45, Nothing)
        put(urlPanel, UrlDataModeLabel, 360, 38, 65, "Data mode")
        put(urlPanel, UrlDataModeCombo, 425, 34, 80, Nothing)
        put(urlPanel, urlStrOrderLabel, 510, 38, 75, "String order")
        put(urlPanel, urlStrModeComboBox, 585, 34, 70, Nothing)
        Me.urlAddrNameComboBox.Items.Add("Auto")
        Me.urlPostPutComboBox.Items.AddRange(New Object() {"POST", "PUT"})
        Me.urlSslComboBox.Items.AddRange(New Object() {"None", "SSL", "SSL + certificate"})
        Me.UrlDataModeCombo.Items.AddRange(New Object() {"Mode 0", "Mode 1", "Mode 2"})
        Me.urlGrid.SetBounds(2, 68, 826, 233)
        Me.urlPanel.Controls.Add(urlGrid)
        cols(urlGrid, "No.|Type|Name|Item|Address|Value|Format|Status|Start|Length|Enabled|Default value",
             New DataGridViewColumn() {paramTextColumn, paramComboColumn, valueTextColumn, valueComboColumn, optionTextColumn, optionTextColumnB, eventComboColumn, actionComboColumn, timeoutTextColumn, retryTextColumn, enabledCheckColumn, headerTextColumn})
        For Each c As ComboBox In New ComboBox() {sqlStrModeComboBox, mqttStrModeComboBox, urlStrModeComboBox}
            c.Items.AddRange(New Object() {"ABCD", "BADC", "CDAB", "DCBA"})
        Next
        For Each c As ComboBox In New ComboBox() {sqlDbTypeComboBox, sqlStrModeComboBox, mqttQosComboBox, mqttRetainComboBox, mqttClearSessionComboBox, mqttStrModeComboBox, smbModeComboBox, urlPostPutComboBox, urlSslComboBox, UrlDataModeCombo, urlStrModeComboBox}
            c.DropDownStyle = ComboBoxStyle.DropDownList
        Next
        ' Lists of the upload grids' combo columns, for rows added by hand (the Fill functions give
        ' their rows their own cells); LoadDeviceData fills the item columns for the device type.
        GridComboColumn3.Items.AddRange(Core.AppState.RowTypes) : GridComboColumn6.Items.AddRange(Core.AppState.ItemTypeNames)
        Column13.Items.AddRange(Core.AppState.DetailTypeNames) : paramComboColumn.Items.AddRange(Core.AppState.UrlTypeNames)
        Column23.Items.AddRange(Core.AppState.OptionNames)
        For Each c As DataGridViewComboBoxColumn In New DataGridViewComboBoxColumn() {GridComboColumn16, GridComboColumn17, ComboColumn9, eventComboColumn, modeComboColumn}
            c.Items.AddRange(Core.AppState.FormatNames)
        Next
        For Each c As DataGridViewComboBoxColumn In New DataGridViewComboBoxColumn() {GridComboColumn26, scopeComboColumn, ComboColumn10, actionComboColumn}
            c.Items.AddRange(Core.AppState.statusstr)
        Next
        ' Rows are picked by clicking a cell (delete, move, copy and read use SelectedRows).
        For Each g As DataGridView In New DataGridView() {dtgsvparam, dtgSetAdd, SqlGrid, mqttGrid, CustomGrid, urlGrid}
            g.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Next

        ' Panel2: message grid above the alarms panel
        Me.alarmsPanel.SetBounds(0, 84, 836, 30)
        Me.alarmsPanel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.alarmGrid.Dock = DockStyle.Fill
        Me.alarmGrid.AllowUserToAddRows = False
        Me.alarmsPanel.Controls.Add(alarmGrid)
        Me.lowerPanel.SetBounds(0, 0, 836, 79)
        Me.InfoGrid.SetBounds(0, 0, 831, 74)
        cols(InfoGrid, "Level|Row|Message", New DataGridViewColumn() {New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn()})
        Me.InfoGrid.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Me.InfoGrid.ReadOnly = True
        Me.lowerPanel.Controls.Add(InfoGrid)
        Me.mainSplit.Panel2.Controls.Add(lowerPanel) : Me.mainSplit.Panel2.Controls.Add(alarmsPanel)

        ' frmMain
        Me.ClientSize = New Size(830, 507)
        Me.Controls.Add(mainSplit) : Me.Controls.Add(imgTreeMinus) : Me.Controls.Add(imgTreeRight) : Me.Controls.Add(picStateNone)
        Me.Controls.Add(mainStatusStrip) : Me.Controls.Add(mainToolStrip) : Me.Controls.Add(AppMenuStrip)
        Me.MainMenuStrip = AppMenuStrip
        Me.Text = "Parameter Manager"
        Me.setupTablePanel.ResumeLayout(False) : Me.mainSplit.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
End Namespace
