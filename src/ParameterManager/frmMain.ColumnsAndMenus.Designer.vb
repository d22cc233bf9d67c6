Namespace ParameterManager
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents GridColumn30 As DataGridViewTextBoxColumn
    Friend WithEvents GridColumn14 As DataGridViewTextBoxColumn
    Friend WithEvents GridComboColumn3 As DataGridViewComboBoxColumn
    Friend WithEvents GridTextColumn10 As DataGridViewTextBoxColumn
    Friend WithEvents GridTextColumn11 As DataGridViewTextBoxColumn
    Friend WithEvents GridComboColumn4 As DataGridViewComboBoxColumn
    Friend WithEvents GridComboColumn16 As DataGridViewComboBoxColumn
    Friend WithEvents GridTextColumn24 As DataGridViewTextBoxColumn
    Friend WithEvents GridCheckColumn1 As DataGridViewCheckBoxColumn
    Friend WithEvents GridTextColumn29 As DataGridViewTextBoxColumn
    Friend WithEvents GridTextColumn14 As DataGridViewTextBoxColumn
    Friend WithEvents GridComboColumn26 As DataGridViewComboBoxColumn
    Friend WithEvents GridComboColumn6 As DataGridViewComboBoxColumn
    Friend WithEvents GridTextColumn17 As DataGridViewTextBoxColumn
    Friend WithEvents GridTextColumn18 As DataGridViewTextBoxColumn
    Friend WithEvents GridComboColumn7 As DataGridViewComboBoxColumn
    Friend WithEvents GridColumn27 As DataGridViewTextBoxColumn
    Friend WithEvents GridTextColumn19 As DataGridViewTextBoxColumn
    Friend WithEvents GridComboColumn17 As DataGridViewComboBoxColumn
    Friend WithEvents GridColumn28 As DataGridViewTextBoxColumn
    Friend WithEvents GridColumn33 As DataGridViewTextBoxColumn
    Friend WithEvents GridCheckColumn8 As DataGridViewCheckBoxColumn
    Friend WithEvents GridColumn31 As DataGridViewTextBoxColumn
    Friend WithEvents FilesMenuItem As ToolStripMenuItem
    Friend WithEvents OpenMenuItem As ToolStripMenuItem
    Friend WithEvents NewMenuItem As ToolStripMenuItem
    Friend WithEvents SaveMenuItem As ToolStripMenuItem
    Friend WithEvents MenuSeparator2 As ToolStripSeparator
    Friend WithEvents FindGate2MenuItem As ToolStripMenuItem
    Friend WithEvents IncExcSeparator As ToolStripSeparator
    Friend WithEvents ExportCsvMenuItem As ToolStripMenuItem
    Friend WithEvents ImportCsvMenuItem As ToolStripMenuItem
    Friend WithEvents MenuSeparator4 As ToolStripSeparator
    Friend WithEvents ExitMenuItem As ToolStripMenuItem
    Friend WithEvents ViewMenuItem As ToolStripMenuItem
    Friend WithEvents BoxInfoMenuItem As ToolStripMenuItem
    Friend WithEvents MenuSeparator5 As ToolStripSeparator
    Friend WithEvents NetParamsMenuItem As ToolStripMenuItem
    Friend WithEvents ComParamsMenuItem As ToolStripMenuItem
    Friend WithEvents MenuSeparatorMfl1 As ToolStripSeparator
    Friend WithEvents ModbusMenuItem As ToolStripMenuItem
    Friend WithEvents MenuSeparator23 As ToolStripSeparator
    Friend WithEvents DataUploadMenuItem As ToolStripMenuItem
    Friend WithEvents ScanListMenuItem As ToolStripMenuItem
    Friend WithEvents EditMenuItem As ToolStripMenuItem
    Friend WithEvents AddMenuItem As ToolStripMenuItem
    Friend WithEvents AckMenuItem As ToolStripMenuItem
    Friend WithEvents RepairCellsMenuItem As ToolStripMenuItem
End Class
End Namespace
