Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ' Controls no Designer file declares. Panel1 of mainSplit holds the six view panels, Panel2
    ' the message grid (lowerPanel) above the alarms panel.
    Friend WithEvents mainSplit As SplitContainer
    ''' <summary>
    ''' HomePanel is the panel GetSetupPanel returns. Most accessors below give a field a second,
    ''' role-based name, so a rename or a search has to cover both the field name and the accessor
    ''' name.
    ''' </summary>
    Friend WithEvents HomePanel As Panel
    Friend WithEvents setupTablePanel As TableLayoutPanel
    Friend WithEvents IoInPanel As Panel
    ''' <summary>
    ''' When FileType is 1, BuildExportLines reads its loop count from this grid's rows but reads
    ''' the data from AppState.Relations by the same index. Adding rows here without adding matching
    ''' relations makes the export read past the relation list.
    ''' </summary>
    Friend WithEvents dtgsvparam As DataGridView
    Friend WithEvents EditPanel As Panel
    Friend WithEvents dtgparmodel As DataGridView
    Friend WithEvents ReportPanel As Panel
    Friend WithEvents dtgpartamodel As DataGridView
    Friend WithEvents DetailsPanel As Panel
    Friend WithEvents deviceNameLabel As Label
    ''' <summary>
    ''' AssignOffsets validates this grid's rows in order and stores them in ScanRows. FindConflict
    ''' compares columns 0, 1 and 2 of every ordered pair of its rows. Column 2 of each row must
    ''' hold a value, because FindConflict calls ToString on it.
    ''' </summary>
    Friend WithEvents dtgSetAdd As DataGridView
    Friend WithEvents UploadPanel As Panel
    Friend WithEvents protocolGroupBox As GroupBox
    Friend WithEvents SqlRadioButton As RadioButton
    Friend WithEvents MqttRadioButton As RadioButton
    Friend WithEvents CustomRadioButton As RadioButton
    Friend WithEvents SqlPanel As Panel
    Friend WithEvents SqlGrid As DataGridView
    Friend WithEvents SqlServerBox As TextBox
    Friend WithEvents SqlPortBox As TextBox
    Friend WithEvents SqlDatabaseBox As TextBox
    Friend WithEvents SqlUserBox As TextBox
    Friend WithEvents SqlPasswordBox As TextBox
    Friend WithEvents SqlAutoColumnCheckBox As CheckBox
    Friend WithEvents MqttPanel As Panel
    Friend WithEvents MqttKeepAliveBox As TextBox
    Friend WithEvents CustomPanel As Panel
    Friend WithEvents CustomGrid As DataGridView
    Friend WithEvents smbListBox As TextBox
    Friend WithEvents smbDefaultValueBox As TextBox
    Friend WithEvents smbUnitBox As TextBox
    Friend WithEvents errLogCheckBox As CheckBox
    Friend WithEvents lowerPanel As Panel
    ''' <summary>
    ''' Export and save both clear this grid before they validate, so it lists only the messages of
    ''' the current run.
    ''' </summary>
    Friend WithEvents InfoGrid As DataGridView
    Friend WithEvents alarmsPanel As Panel
    Friend WithEvents alarmGrid As DataGridView
    Friend WithEvents imgTreeMinus As PictureBox
    Friend WithEvents imgTreeRight As PictureBox
    Friend WithEvents picStateNone As PictureBox
    Friend WithEvents mainToolStrip As ToolStrip
    Friend WithEvents SaveButton As ToolStripButton
    Friend WithEvents plusButton As ToolStripButton
    Friend WithEvents MoveToolSeparator As ToolStripSeparator
    ''' <summary>
    ''' Export and save show a message and stop while this box is disabled. When it is enabled,
    ''' WriteExportFile puts its text into the file header and appends it to the default file name
    ''' in the save dialog.
    ''' </summary>
    Friend WithEvents ToolStripTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents cboMoveWriteList As ToolStripComboBox
    Friend WithEvents mainStatusStrip As StatusStrip
    Friend WithEvents secondWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents thirdWorker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Of the three OpenFileDialog fields, only importFileDialog has an accessor,
    ''' GetOpenFileDialog.
    ''' </summary>
    Friend WithEvents BrowseFileDialog As OpenFileDialog
    Friend WithEvents LoadFileDialog As OpenFileDialog
    Friend WithEvents importFileDialog As OpenFileDialog
    ''' <summary>
    ''' WriteExportFile resets this dialog and shows it when a save-as is requested or
    ''' AppState.FilePath names no existing file. Cancelling the dialog ends the write with -1
    ''' before anything is written.
    ''' </summary>
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog

#Region "Accessors"
    ''' <summary>
    ''' Each accessor returns or assigns one field and does nothing else. The role names do not
    ''' match the field names: GetSystemGrid returns dtgsvparam, GetNetworkGrid returns dtgparmodel
    ''' and GetHistoryGrid returns dtgpartamodel.
    ''' </summary>
    Private Function GetMainSplit() As SplitContainer
        Return mainSplit
    End Function
    Private Function GetSetupPanel() As Panel
        Return HomePanel
    End Function
    Private Function GetSetupTablePanel() As TableLayoutPanel
        Return setupTablePanel
    End Function
    Private Function GetSystemPanel() As Panel
        Return IoInPanel
    End Function
    Private Function GetSystemGrid() As DataGridView
        Return dtgsvparam
    End Function
    Private Function GetNetworkPanel() As Panel
        Return EditPanel
    End Function
    Private Function GetNetworkGrid() As DataGridView
        Return dtgparmodel
    End Function
    Private Function GetHistoryPanel() As Panel
        Return ReportPanel
    End Function
    Private Function GetHistoryGrid() As DataGridView
        Return dtgpartamodel
    End Function
    ''' <summary>
    ''' The messages panel and grid are DetailsPanel and dtgSetAdd. They are not InfoGrid, which
    ''' GetLowerGrid returns.
    ''' </summary>
    Private Function GetMessagesPanel() As Panel
        Return DetailsPanel
    End Function
    Private Function GetMessagesGrid() As DataGridView
        Return dtgSetAdd
    End Function
    Private Function GetDeviceNameLabel() As Label
        Return deviceNameLabel
    End Function
    Private Function GetProtocolPanel() As Panel
        Return UploadPanel
    End Function
    Private Function GetProtocolGroupBox() As GroupBox
        Return protocolGroupBox
    End Function
    ''' <summary>
    ''' The primary detail pair is the SQL panel and grid, and the alternate pair is the custom
    ''' panel and grid.
    ''' </summary>
    Private Function GetPrimaryDetailPanel() As Panel
        Return SqlPanel
    End Function
    Private Function GetPrimaryDetailGrid() As DataGridView
        Return SqlGrid
    End Function
    Private Function GetMqttPanel() As Panel
        Return MqttPanel
    End Function
    Private Function GetMqttGrid() As DataGridView
        Return mqttGrid
    End Function
    ''' <summary>
    ''' After SetMqttGrid runs, later calls to GetMqttGrid return the grid passed in, not the one
    ''' held before.
    ''' </summary>
    Private Sub SetMqttGrid(ByVal grid As DataGridView)
        mqttGrid = grid
    End Sub
    Private Function GetAltDetailPanel() As Panel
        Return CustomPanel
    End Function
    Private Function GetAltDetailGrid() As DataGridView
        Return CustomGrid
    End Function
    Private Function GetUrlPanel() As Panel
        Return urlPanel
    End Function
    Private Function GetUrlGrid() As DataGridView
        Return urlGrid
    End Function
    ''' <summary>
    ''' SetUrlGrid works the same way: GetUrlGrid returns whatever grid was assigned last.
    ''' </summary>
    Private Sub SetUrlGrid(ByVal grid As DataGridView)
        urlGrid = grid
    End Sub
    Private Function GetLowerPanel() As Panel
        Return lowerPanel
    End Function
    Private Function GetLowerGrid() As DataGridView
        Return InfoGrid
    End Function
    Private Function GetAlarmsPanel() As Panel
        Return alarmsPanel
    End Function
    Private Function GetAlarmGrid() As DataGridView
        Return alarmGrid
    End Function
    Private Function GetCommandWorker() As System.ComponentModel.BackgroundWorker
        Return commandWorker
    End Function
    Private Function GetSecondWorker() As System.ComponentModel.BackgroundWorker
        Return secondWorker
    End Function
    Private Function GetThirdWorker() As System.ComponentModel.BackgroundWorker
        Return thirdWorker
    End Function
    ''' <summary>
    ''' Callers that ask for the open dialog get importFileDialog, not BrowseFileDialog or
    ''' LoadFileDialog.
    ''' </summary>
    Private Function GetOpenFileDialog() As OpenFileDialog
        Return importFileDialog
    End Function
    Private Function GetPlusButton() As ToolStripButton
        Return plusButton
    End Function
    Private Function GetErrLogCheckBox() As CheckBox
        Return errLogCheckBox
    End Function
    ''' <summary>
    ''' The list, default value and unit boxes are the smb-prefixed text boxes, even though their
    ''' accessor names carry no prefix.
    ''' </summary>
    Private Function GetListTextBox() As TextBox
        Return smbListBox
    End Function
    Private Function GetDefaultValueBox() As TextBox
        Return smbDefaultValueBox
    End Function
    Private Function GetUnitTextBox() As TextBox
        Return smbUnitBox
    End Function
    Private Function GetSmbPeriodBox() As TextBox
        Return smbPeriodBox
    End Function
    Private Function GetSmbModeComboBox() As ComboBox
        Return smbModeComboBox
    End Function
    Private Function GetSqlStrModeComboBox() As ComboBox
        Return sqlStrModeComboBox
    End Function
    Private Function GetMqttStrModeComboBox() As ComboBox
        Return mqttStrModeComboBox
    End Function
    Private Function GetUrlStrModeComboBox() As ComboBox
        Return urlStrModeComboBox
    End Function
    Private Function GetReadExByteCheckBox() As CheckBox
        Return readExByteCheckBox
    End Function
    Private Function GetReadExWordCheckBox() As CheckBox
        Return readExWordCheckBox
    End Function
    Private Function GetSendExByteCheckBox() As CheckBox
        Return sendExByteCheckBox
    End Function
    Private Function GetSendExWordCheckBox() As CheckBox
        Return sendExWordCheckBox
    End Function
    Private Function GetRecvTimeBox() As TextBox
        Return recvTimeBox
    End Function
    Private Function GetUrlAddrNameComboBox() As ComboBox
        Return urlAddrNameComboBox
    End Function
    Private Function GetUrlDataModeCombo() As ComboBox
        Return UrlDataModeCombo
    End Function
    Private Function GetUrlPeriodPortBox() As TextBox
        Return urlPeriodPortBox
    End Function
    Private Function GetUrlPostPutComboBox() As ComboBox
        Return urlPostPutComboBox
    End Function
    Private Function GetUrlSslComboBox() As ComboBox
        Return urlSslComboBox
    End Function
    Private Function GetUrlSerialLineBox() As TextBox
        Return urlSerialLineBox
    End Function
    Private Function GetUrlRadioButton() As RadioButton
        Return urlRadioButton
    End Function
#End Region

    ''' <summary>
    ''' SetDetailGrid replaces CustomGrid, the field GetAltDetailGrid returns. CustomGrid is
    ''' declared WithEvents, so assigning a new grid detaches any Handles-clause handlers from the
    ''' old grid and attaches them to the new one.
    ''' </summary>
    Private Sub SetDetailGrid(ByVal grid As DataGridView)
        CustomGrid = grid
    End Sub

End Class

End Namespace
