Namespace ParameterManager
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents mqttClientIdBox As TextBox
    Friend WithEvents mqIdLabel As Label
    Friend WithEvents mqttGrid As DataGridView
    Friend WithEvents mqttPortBox As TextBox
    Friend WithEvents mqttPasswordBox As TextBox
    Friend WithEvents mqBrokerLabel As Label
    Friend WithEvents mqttUserNameBox As TextBox
    Friend WithEvents mqUserLabel As Label
    Friend WithEvents mqPeriodLabel As Label
    Friend WithEvents mqttSectionLabel As Label
    Friend WithEvents mqPortLabel As Label
    Friend WithEvents mqPasswordLabel As Label
    Friend WithEvents mqttQosComboBox As ComboBox
    Friend WithEvents mysqlPeriodBox As TextBox
    Friend WithEvents smbPeriodBox As TextBox
    Friend WithEvents commandWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents sqlSoftLabel As Label
    Friend WithEvents sqlDbTypeComboBox As ComboBox
    Friend WithEvents sqlNetPortLabel As Label
    Friend WithEvents boxType13Button As Button
    Friend WithEvents boxType12Button As Button
    Friend WithEvents downBoxButton As Button
    Friend WithEvents urlRadioButton As RadioButton
    Friend WithEvents urlPanel As Panel
    Friend WithEvents urlPeriodPortBox As TextBox
    Friend WithEvents urlGrid As DataGridView
    Friend WithEvents urlAddrNameLabel As Label
    Friend WithEvents urlPeriodPortLabel As Label
    Friend WithEvents urlModeLabel As Label
    Friend WithEvents urlStrModeComboBox As ComboBox
    Friend WithEvents urlStrOrderLabel As Label
    Friend WithEvents sqlStrModeComboBox As ComboBox
    Friend WithEvents sqlStrOrderLabel As Label
    Friend WithEvents mqttStrModeComboBox As ComboBox
    Friend WithEvents mqStrOrderLabel As Label
    Friend WithEvents smbModeComboBox As ComboBox
    Friend WithEvents smbProtLabel As Label
    Friend WithEvents mqttAcLabel As Label
    Friend WithEvents firstImageColumn As DataGridViewImageColumn
    Friend WithEvents secondTextColumn As DataGridViewTextBoxColumn
    Friend WithEvents thirdTextColumn As DataGridViewTextBoxColumn
    Friend WithEvents secondImageColumn As DataGridViewImageColumn
    Friend WithEvents thirdTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents fourthTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents smbRecvLabel As Label
    Friend WithEvents readExByteCheckBox As CheckBox
    Friend WithEvents readExWordCheckBox As CheckBox
    Friend WithEvents smbSendLabel As Label
    Friend WithEvents sendExByteCheckBox As CheckBox
    Friend WithEvents sendExWordCheckBox As CheckBox
    Friend WithEvents sqlAutoByKeyCheckBox As CheckBox
    Friend WithEvents moveUpButton As ToolStripButton
End Class
End Namespace
