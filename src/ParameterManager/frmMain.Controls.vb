Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ' Controls no first-commit file declares. Panel1 of mainSplit holds the six view panels, Panel2
    ' the message grid (lowerPanel) above the alarms panel.
    Friend WithEvents mainSplit As SplitContainer
    Friend WithEvents HomePanel As Panel
    Friend WithEvents setupTablePanel As TableLayoutPanel
    Friend WithEvents IoInPanel As Panel
    Friend WithEvents dtgsvparam As DataGridView
    Friend WithEvents EditPanel As Panel
    Friend WithEvents dtgparmodel As DataGridView
    Friend WithEvents ReportPanel As Panel
    Friend WithEvents dtgpartamodel As DataGridView
    Friend WithEvents DetailsPanel As Panel
    Friend WithEvents deviceNameLabel As Label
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
    Friend WithEvents txt_UrlType As TextBox
    Friend WithEvents txt_UrlHostname As TextBox
    Friend WithEvents txt_Urldomain As TextBox
    Friend WithEvents errLogCheckBox As CheckBox
    Friend WithEvents lowerPanel As Panel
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
    Friend WithEvents ToolStripTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents cboMoveWriteList As ToolStripComboBox
    Friend WithEvents mainStatusStrip As StatusStrip
    Friend WithEvents secondWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents thirdWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents BrowseFileDialog As OpenFileDialog
    Friend WithEvents LoadFileDialog As OpenFileDialog
    Friend WithEvents importFileDialog As OpenFileDialog
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog

#Region "Accessors"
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
    Private Function GetOpenFileDialog() As OpenFileDialog
        Return importFileDialog
    End Function
    Private Function GetPlusButton() As ToolStripButton
        Return plusButton
    End Function
    Private Function GetErrLogCheckBox() As CheckBox
        Return errLogCheckBox
    End Function
    Private Function GetListTextBox() As TextBox
        Return txt_UrlType
    End Function
    Private Function GetDefaultValueBox() As TextBox
        Return txt_UrlHostname
    End Function
    Private Function GetUnitTextBox() As TextBox
        Return txt_Urldomain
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

#Region "Other names of the same controls"
    ' Parameter grid (Catalog groups).
    Private Function GetParameterGrid() As DataGridView
        Return dtgparmodel
    End Function
    Private Function EditGrid() As DataGridView
        Return dtgparmodel
    End Function
    Private Function dtgDeviceInfo() As DataGridView
        Return dtgparmodel
    End Function
    ' Template grid (FormTemplates).
    Private Function GetTemplateGrid() As DataGridView
        Return dtgpartamodel
    End Function
    Private Function dtgShowInfo() As DataGridView
        Return dtgpartamodel
    End Function
    Private Function ReportGrid() As DataGridView
        Return dtgpartamodel
    End Function
    ' Message grid: every grid that is cleared right before AddInfor writes.
    Private Function dgvMain() As DataGridView
        Return InfoGrid
    End Function
    Private Function dtgShowAction() As DataGridView
        Return InfoGrid
    End Function
    Private Function ResultGrid() As DataGridView
        Return InfoGrid
    End Function
    Private Function TagRows() As DataGridView
        Return InfoGrid
    End Function
    Private Function FtpFileGrid() As DataGridView
        Return InfoGrid
    End Function
    Private Function GetImportGrid() As DataGridView
        Return InfoGrid
    End Function
    ' Channel / user-output grid.
    Private Function DetailsGrid() As DataGridView
        Return dtgSetAdd
    End Function
    Private Function UserOutputGrid() As DataGridView
        Return dtgSetAdd
    End Function
    Private Function CurrentGrid() As DataGridView
        Return dtgSetAdd
    End Function
    Private Function GetSlGrid() As DataGridView
        Return dtgSetAdd
    End Function
    Private Function UserOutputPanel() As Panel
        Return DetailsPanel
    End Function
    ' Relation list of FileType 1 exports: the advanced list (the IO grid).
    ' IO grid (ParamRow records).
    Private Function IoInGrid() As DataGridView
        Return dtgsvparam
    End Function
    Private Function dgvParamRows() As DataGridView
        Return dtgsvparam
    End Function
    Private Function SummaryGrid() As DataGridView
        Return dtgsvparam
    End Function
    ' The advanced list of frmMain.ChannelGrid: its type column (1) sets the description column (2).
    Private Function SummaryPanel() As Panel
        Return IoInPanel
    End Function
    ' Upload targets.
    Private Function OverviewPanel() As Panel
        Return UploadPanel
    End Function
    Private Function SQL_grd() As DataGridView
        Return SqlGrid
    End Function
    Private Function GetActiveDirGrid() As DataGridView
        Return SqlGrid
    End Function
    Private Function SMB_grd() As DataGridView
        Return CustomGrid
    End Function
    Private Function GetSmbGrid() As DataGridView
        Return CustomGrid
    End Function
    Private Function GetDetailGrid() As DataGridView
        Return CustomGrid
    End Function
    Private Sub SetDetailGrid(ByVal grid As DataGridView)
        CustomGrid = grid
    End Sub
    Private Function DeviceGrid() As DataGridView
        Return CustomGrid
    End Function
    Private Function MQTT_txt_sub() As TextBox
        Return mqttClientIdBox
    End Function
    Private Function MQTT_txt_timeout() As TextBox
        Return MqttKeepAliveBox
    End Function
    ' The pack name is typed into the tool strip box that Save and Export require enabled.
    ' Navigation is blocked while the main split container is disabled.
    Private Function NavigationPanel() As SplitContainer
        Return mainSplit
    End Function
    ' Group icons: the toggles compare cell images by reference, so expanded and collapsed each
    ' have one image under all their names.
    Private Function picStateOn() As PictureBox
        Return imgTreeMinus
    End Function
    Private Function ExpandedIcon() As PictureBox
        Return imgTreeMinus
    End Function
    Private Function picExpand() As PictureBox
        Return imgTreeMinus
    End Function
    Private Function picStateOff() As PictureBox
        Return imgTreeRight
    End Function
    Private Function CollapsedIcon() As PictureBox
        Return imgTreeRight
    End Function
    Private Function picCollapse() As PictureBox
        Return imgTreeRight
    End Function
#End Region

End Class

''' <summary>
''' The callers' name for the getter of frmMain.AddMenuItem. Inside the form that name belongs to
''' the accessor VB generates for the WithEvents field, so it lives here; the constructor sets the
''' owner.
''' </summary>
Friend Module AddMenuAccess
    Friend AddMenuOwner As frmMain
    Friend Function get_AddMenuItem() As ToolStripMenuItem
        Return AddMenuOwner.AddMenuItem
    End Function
End Module
End Namespace
