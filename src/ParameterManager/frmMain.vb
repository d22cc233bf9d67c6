' Lays out the parameter manager's main window and drives its startup and shutdown.
' InitializeLayout sizes a split container and stacks several same-sized panels in its first pane,
' with only the setup panel visible. A protocol panel in that pane holds a header group box and
' four alternate detail panels. It then applies a stored access level, loads form data, builds
' templates and the catalog for group 1, device 1, and loads that device. CenterOverlay and
' ResizeContentPanels place controls from the current sizes of their containers and take standard
' event-handler arguments. Closing asks for confirmation, requests cancellation of three
' background workers, and then ends the process.
Namespace ParameterManager
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read once from resources and assigned to the form's text at startup.
    ''' </summary>
    Private _baseTitle As String = Resources.UiStrings.AppTitle

    Private Sub InitializeLayout(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim spcMain As SplitContainer
        Dim pnlSetup As Panel, pnlSystem As Panel

        Dim dgvSystem As DataGridView
        Dim pnlMessages As Panel, dgvMessages As DataGridView
        Dim headerFont As Font

        ' The form is sized before the split container because the split's size is derived from
        ' it: 846 - 10 gives 836 wide and 546 - 80 gives 466 tall, starting 60 pixels down.
        Me.Height = 546
        Me.Width = 846
        Me.Text = _baseTitle
        Me.CenterToScreen()

        spcMain = GetMainSplit()

        spcMain.Top = 60
        spcMain.Left = 0
        spcMain.Width = Me.Width - 10
        spcMain.Height = Me.Height - 80
        ' Anchoring on all four sides after sizing keeps these margins fixed as the form resizes,
        ' since WinForms records the distances to the parent's edges when Anchor is set.
        spcMain.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        spcMain.SplitterDistance = 348

        ' Each first-pane panel (setup, system, network, history, messages, protocol) takes the
        ' full size of Panel1 at its origin, so they overlap and the one shown is chosen by its
        ' Visible flag; setup is the only one visible at start.
        pnlSetup = GetSetupPanel()
        pnlSetup.Top = 0
        pnlSetup.Left = 0
        pnlSetup.Width = GetMainSplit().Panel1.Width
        pnlSetup.Height = GetMainSplit().Panel1.Height
        pnlSetup.BackColor = Color.White

        pnlSetup.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlSetup.Visible = True

        ' Centering uses floating division and the result is rounded when stored in the integer
        ' Top; for example a 400-high panel and a 101-high table give 200 - 50.5 = 149.5, stored
        ' as 150.
        GetSetupTablePanel().Top = (GetSetupPanel().Height / 2) - (GetSetupTablePanel().Height / 2)
        GetSetupTablePanel().Left = (GetSetupPanel().Width / 2) - (GetSetupTablePanel().Width / 2)

        pnlSystem = GetSystemPanel()
        pnlSystem.Top = 0
        pnlSystem.Left = 0
        pnlSystem.Width = GetMainSplit().Panel1.Width
        pnlSystem.Height = GetMainSplit().Panel1.Height
        pnlSystem.BackColor = Color.White

        pnlSystem.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlSystem.Visible = False

        dgvSystem = GetSystemGrid()
        dgvSystem.Top = 0
        dgvSystem.Left = 0
        dgvSystem.Width = GetSystemPanel().Width - 5
        dgvSystem.Height = GetSystemPanel().Height

        dgvSystem.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        Dim pnlNetwork As Panel, dgvNetwork As DataGridView
        pnlNetwork = GetNetworkPanel()

        pnlNetwork.Top = 0
        pnlNetwork.Left = 0
        pnlNetwork.Width = GetMainSplit().Panel1.Width
        pnlNetwork.Height = GetMainSplit().Panel1.Height
        pnlNetwork.BackColor = Color.White
        pnlNetwork.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlNetwork.Visible = False
        dgvNetwork = GetNetworkGrid()
        dgvNetwork.Top = 0
        dgvNetwork.Left = 0
        ' The network and history grids are sized from the system panel rather than their own
        ' panels; all three were just given Panel1's size, so the result is the same.
        dgvNetwork.Width = GetSystemPanel().Width - 5
        dgvNetwork.Height = GetSystemPanel().Height

        dgvNetwork.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        Dim pnlHistorical As Panel, dgvHistorical As DataGridView
        pnlHistorical = GetHistoryPanel()

        pnlHistorical.Top = 0
        pnlHistorical.Left = 0
        pnlHistorical.Width = GetMainSplit().Panel1.Width
        pnlHistorical.Height = GetMainSplit().Panel1.Height
        pnlHistorical.BackColor = Color.White
        pnlHistorical.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlHistorical.Visible = False
        dgvHistorical = GetHistoryGrid()
        dgvHistorical.Top = 0
        dgvHistorical.Left = 0
        dgvHistorical.Width = GetSystemPanel().Width - 5

        dgvHistorical.Height = GetSystemPanel().Height
        dgvHistorical.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        pnlMessages = GetMessagesPanel()
        pnlMessages.Top = 0
        pnlMessages.Left = 0
        pnlMessages.Width = GetMainSplit().Panel1.Width
        pnlMessages.Height = GetMainSplit().Panel1.Height
        pnlMessages.BackColor = Color.White
        pnlMessages.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlMessages.Visible = False

        dgvMessages = GetMessagesGrid()
        dgvMessages.Top = 0
        dgvMessages.Left = 0
        dgvMessages.Width = GetMessagesPanel().Width - 5
        ' The messages grid is 4 pixels shorter than its panel, unlike the other list grids, which
        ' take the full panel height.
        dgvMessages.Height = GetMessagesPanel().Height - 4
        dgvMessages.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        Dim pnlProtocol As Panel, grpProtocol As GroupBox
        pnlProtocol = GetProtocolPanel()
        pnlProtocol.Top = 0
        pnlProtocol.Left = 0
        pnlProtocol.Width = GetMainSplit().Panel1.Width
        pnlProtocol.Height = GetMainSplit().Panel1.Height
        pnlProtocol.BackColor = Color.White
        pnlProtocol.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlProtocol.Visible = False

        grpProtocol = GetProtocolGroupBox()
        ' A Top of -6 puts part of the group box frame above the panel's top edge, where it is
        ' clipped; it is anchored top, left and right only, so it stretches sideways but keeps its
        ' 44-pixel height.
        grpProtocol.Top = -6
        grpProtocol.Left = 2
        grpProtocol.Width = GetProtocolPanel().Width - 7
        grpProtocol.Height = 44
        grpProtocol.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

        Dim pnlPrimaryDetail As Panel, dgvPrimaryDetail As DataGridView
        ' The four protocol sub-panels share one spot below the group box at Top 40, and only
        ' primary detail starts visible. Each grid inside is pushed down (90, 65, 66 or 68) to
        ' leave room above it, and its height is cut by a little more than that offset so a small
        ' bottom margin remains, e.g. top 90 with height panel - 98.
        pnlPrimaryDetail = GetPrimaryDetailPanel()
        pnlPrimaryDetail.Top = 40
        pnlPrimaryDetail.Left = 2
        pnlPrimaryDetail.Width = GetProtocolPanel().Width - 5
        pnlPrimaryDetail.Height = GetProtocolPanel().Height - 40
        pnlPrimaryDetail.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlPrimaryDetail.Visible = True

        dgvPrimaryDetail = GetPrimaryDetailGrid()
        dgvPrimaryDetail.Top = 90
        dgvPrimaryDetail.Left = 2
        dgvPrimaryDetail.Width = GetPrimaryDetailPanel().Width - 5
        dgvPrimaryDetail.Height = GetPrimaryDetailPanel().Height - 98
        dgvPrimaryDetail.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        Dim pnlMqtt As Panel, dgvMqtt As DataGridView
        pnlMqtt = GetMqttPanel()
        pnlMqtt.Top = 40
        pnlMqtt.Left = 2
        pnlMqtt.Width = GetProtocolPanel().Width - 5
        pnlMqtt.Height = GetProtocolPanel().Height - 40
        pnlMqtt.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlMqtt.Visible = False

        dgvMqtt = GetMqttGrid()
        dgvMqtt.Top = 65
        dgvMqtt.Left = 2
        dgvMqtt.Width = GetMqttPanel().Width - 5
        dgvMqtt.Height = GetMqttPanel().Height - 72
        dgvMqtt.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        Dim pnlAltDetail As Panel, dgvAltDetail As DataGridView
        pnlAltDetail = GetAltDetailPanel()
        pnlAltDetail.Top = 40
        pnlAltDetail.Left = 2
        pnlAltDetail.Width = GetProtocolPanel().Width - 5
        pnlAltDetail.Height = GetProtocolPanel().Height - 42
        pnlAltDetail.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlAltDetail.Visible = False

        dgvAltDetail = GetAltDetailGrid()
        dgvAltDetail.Top = 66
        dgvAltDetail.Left = 2
        dgvAltDetail.Width = GetAltDetailPanel().Width - 5
        dgvAltDetail.Height = GetAltDetailPanel().Height - 71
        dgvAltDetail.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        Dim pnlUrl As Panel, dgvUrl As DataGridView
        pnlUrl = GetUrlPanel()
        pnlUrl.Top = 40
        pnlUrl.Left = 2
        pnlUrl.Width = GetProtocolPanel().Width - 5
        pnlUrl.Height = GetProtocolPanel().Height - 40
        pnlUrl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlUrl.Visible = False

        dgvUrl = GetUrlGrid()
        dgvUrl.Top = 68
        dgvUrl.Left = 2
        dgvUrl.Width = GetUrlPanel().Width - 5
        dgvUrl.Height = GetUrlPanel().Height - 75
        dgvUrl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        ' Called directly with Nothing because it ignores its arguments; it re-centers the setup
        ' table and positions the device name label.
        Call CenterOverlay(Nothing, Nothing)

        ' One 9-point font object is shared by the header style of both the history and messages
        ' grids.
        headerFont = New Font(Resources.UiStrings.GridFontName(), 9)
        GetHistoryGrid().ColumnHeadersDefaultCellStyle.Font = headerFont
        GetMessagesGrid().ColumnHeadersDefaultCellStyle.Font = headerFont

        Dim AccessLevel As String, success As Boolean
        ' When the setting exists, the level is reset to 0 and raised to 1 only if the read
        ' succeeds and Val yields 1. Val returns 0 for non-numeric text, so any other value leaves
        ' level 0. ApplyAccessLevel runs only for level 1. If the setting is absent,
        ' UserAccessLevel is left as it was.
        If Core.AppState.HasAccessSetting(Resources.UiStrings.AccessSection(), Resources.UiStrings.AccessKey()) Then
            AccessLevel = Resources.UiStrings.DefaultAccessLevel()
            success = Core.AppState.ReadAccessSetting(Resources.UiStrings.AccessSection(), Resources.UiStrings.AccessKey(), AccessLevel)
            Core.AppState.UserAccessLevel = 0
            If success And Val(AccessLevel) = 1 Then
                Core.AppState.UserAccessLevel = 1
                ApplyAccessLevel(Core.AppState.UserAccessLevel)

            End If
        End If

        LoadFormData()

        Core.AppState.SaveSettings()
        ' Startup always selects group 1, device 1. Templates and the catalog are built for that
        ' pair before the first stored selection is applied and the device data is loaded.
        Core.AppState.CurrentGroup = 1
        Core.AppState.CurrentDevice = 1
        Core.FormTemplates.BuildTemplates(Core.AppState.CurrentGroup, Core.AppState.CurrentDevice)
        Core.Catalog.BuildCatalog(Core.AppState.CurrentGroup, Core.AppState.CurrentDevice)
        SelectEntry(Core.AppState.Selections(0))
        LoadDeviceData(Core.AppState.CurrentGroup, Core.AppState.CurrentDevice, True)
        ' The window state is set back to Normal as the last step of layout.
        Me.WindowState = FormWindowState.Normal

    End Sub
    Private Sub CenterOverlay(ByVal sender As Object, ByVal e As System.EventArgs)

        GetSetupTablePanel().Top = (GetSetupPanel().Height / 2) - (GetSetupTablePanel().Height / 2)
        GetSetupTablePanel().Left = (GetSetupPanel().Width / 2) - (GetSetupTablePanel().Width / 2)

        ' The label gets a fixed 116 by 42 size and sits 2 pixels inside the top-left corner of
        ' the messages grid, so it overlays that corner; its final background is the system
        ' control colour.
        GetDeviceNameLabel().Width = 116
        GetDeviceNameLabel().Height = 42
        GetDeviceNameLabel().BackColor = Color.Transparent
        GetDeviceNameLabel().Top = GetMessagesGrid().Top + 2
        GetDeviceNameLabel().Left = GetMessagesGrid().Left + 2
        GetDeviceNameLabel().BackColor = SystemColors.Control
    End Sub
    Private Sub ResizeContentPanels(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pnlLower As Panel, dgvLower As DataGridView

        ' The lower panel fills the second pane minus the alarms panel height and a 5-pixel gap;
        ' for example a 466-high pane and a 100-high alarms panel give 361, and the grid inside
        ' then gets 356.
        pnlLower = GetLowerPanel()
        pnlLower.Top = 0
        pnlLower.Left = 0
        pnlLower.Width = GetMainSplit().Panel2.Width
        pnlLower.Height = GetMainSplit().Panel2.Height - GetAlarmsPanel().Height - 5
        pnlLower.BackColor = Color.White
        pnlLower.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        dgvLower = GetLowerGrid()
        dgvLower.Top = 0
        dgvLower.Left = 0
        dgvLower.Width = GetLowerPanel().Width - 5
        dgvLower.Height = GetLowerPanel().Height - 5
        dgvLower.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    End Sub
    Private Sub ExitClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    Private Sub ConfirmClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, the Yes/No/Cancel button set. Only Yes
        ' lets the close continue; No, Cancel or Escape set e.Cancel and keep the form open.
        Select Case MsgBox(Prompt:=Resources.UiStrings.ExitPrompt(), Buttons:=MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Title:=Resources.UiStrings.ExitTitle())
            Case MsgBoxResult.Yes
            Case Else
                e.Cancel = True
                Exit Sub
        End Select

        ' CancelAsync only requests cancellation, which each worker must notice through
        ' CancellationPending; closing does not wait for the workers to stop.
        If GetCommandWorker().IsBusy Then GetCommandWorker().CancelAsync()
        If GetSecondWorker().IsBusy Then GetSecondWorker().CancelAsync()
        If GetThirdWorker().IsBusy Then GetThirdWorker().CancelAsync()

    End Sub
    ''' <summary>
    ''' The End statement stops the whole process once the form has closed, including any workers
    ''' still running, without running pending Finally blocks or Dispose calls.
    ''' </summary>
    Private Sub FinalizeApp(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        End
    End Sub
End Class

End Namespace
