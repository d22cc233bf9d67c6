Namespace ParameterManager
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents moveDownButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents mqttCaFileButton As System.Windows.Forms.Button
    Friend WithEvents mqttCaFileCaption As System.Windows.Forms.Label
    Friend WithEvents mqttCaClearButton As System.Windows.Forms.Button
    Friend WithEvents sqlKey2Box As System.Windows.Forms.TextBox
    Friend WithEvents sqlPassword2Label As System.Windows.Forms.Label
    Friend WithEvents sqlUser2Box As System.Windows.Forms.TextBox
    Friend WithEvents sqlUser2Label As System.Windows.Forms.Label
    Friend WithEvents sqlPort2Box As System.Windows.Forms.TextBox
    Friend WithEvents sqlNetPort2Label As System.Windows.Forms.Label
    Friend WithEvents sqlServer2Box As System.Windows.Forms.TextBox
    Friend WithEvents sqlIpAddr2Label As System.Windows.Forms.Label
    Friend WithEvents recvTimeBox As System.Windows.Forms.TextBox
    Friend WithEvents urlRecvWaitLabel As System.Windows.Forms.Label
    Friend WithEvents urlRecvTimeCaption As System.Windows.Forms.Label
    Friend WithEvents mqttRetainComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents statusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents extraStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents boxIdStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents boxIpStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents serialStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mqttClearSessionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents binSendPanel As System.Windows.Forms.Panel
    Friend WithEvents urlSslComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents urlCertificateLabel As System.Windows.Forms.Label
    Friend WithEvents urlAddrNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents mqttBrokerComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents urlPostPutComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents urlCommandLabel As System.Windows.Forms.Label
    Friend WithEvents mqttPingBrokerCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents nameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents imageComboColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents valueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents detailColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents typeComboColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents indexColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents modeComboColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents unitColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents typesToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents urlSerialLineBox As System.Windows.Forms.TextBox
    Friend WithEvents paramTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents paramComboColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents valueTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents valueComboColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents optionTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents optionTextColumnB As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents eventComboColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents actionComboColumn As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents timeoutTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents retryTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents enabledCheckColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents headerTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bodyTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents scopeComboColumn As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
End Namespace
