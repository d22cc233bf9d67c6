Namespace ParameterManager
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents RepairCellsMenu As ToolStripMenuItem
    Friend WithEvents SeparatorTwenty As ToolStripSeparator
    Friend WithEvents DeleteMenu As ToolStripMenuItem
    Friend WithEvents DeleteCurrentDeviceMenu As ToolStripMenuItem
    Friend WithEvents ClearMenu As ToolStripMenuItem
    Friend WithEvents SeparatorTwo As ToolStripSeparator
    Friend WithEvents OpenTagFileMenu As ToolStripMenuItem
    Friend WithEvents BrowseOpcMenu As ToolStripMenuItem
    Friend WithEvents ParameterMenu As ToolStripMenuItem
    Friend WithEvents UploadMenu As ToolStripMenuItem
    Friend WithEvents ParameterCheckMenu As ToolStripMenuItem
    Friend WithEvents DownloadMenu As ToolStripMenuItem
    Friend WithEvents SeparatorTwentyTwo As ToolStripSeparator
    Friend WithEvents ClientVpnMenu As ToolStripMenuItem
    Friend WithEvents CalibrateTimeMenu As ToolStripMenuItem
    Friend WithEvents TransferBufferMenu As ToolStripMenuItem
    Friend WithEvents OtherParameterMenu As ToolStripMenuItem
    Friend WithEvents ToolMenu As ToolStripMenuItem
    Friend WithEvents CommTestMenu As ToolStripMenuItem
    Friend WithEvents SeparatorSeven As ToolStripSeparator
    Friend WithEvents RestartMenu As ToolStripMenuItem
    Friend WithEvents SeparatorEight As ToolStripSeparator
    Friend WithEvents FindGateMenu As ToolStripMenuItem
    Friend WithEvents FindDeviceMenu As ToolStripMenuItem
    Friend WithEvents SeparatorSixteen As ToolStripSeparator
    Friend WithEvents FindDataMenu As ToolStripMenuItem
    Friend WithEvents SeparatorSeventeen As ToolStripSeparator
    Friend WithEvents IgtDataMenu As ToolStripMenuItem
    Friend WithEvents ScriptMenu As ToolStripMenuItem
    Friend WithEvents ScriptDownloadMenu As ToolStripMenuItem
    Friend WithEvents ScriptLoadMenu As ToolStripMenuItem
    Friend WithEvents ScriptLogMenu As ToolStripMenuItem
    Friend WithEvents SeparatorFive As ToolStripSeparator
    Friend WithEvents ScriptManualMenu As ToolStripMenuItem
    Friend WithEvents ScriptGuideMenu As ToolStripMenuItem
    Friend WithEvents HelpMenu As ToolStripMenuItem
    Friend WithEvents QuickUploadMenu As ToolStripMenuItem
    Friend WithEvents UploadParameterMenu As ToolStripMenuItem
    Friend WithEvents ModifyParameterMenu As ToolStripMenuItem
    Friend WithEvents MenuItemNine As ToolStripMenuItem
    Friend WithEvents RestartGatewayTestMenu As ToolStripMenuItem
    Friend WithEvents RelatedFunctionTestMenu As ToolStripMenuItem
    Friend WithEvents SeparatorTwelve As ToolStripSeparator
    Friend WithEvents SystemUpdateMenu As ToolStripMenuItem
    Friend WithEvents RestoreMenu As ToolStripMenuItem
End Class
End Namespace
