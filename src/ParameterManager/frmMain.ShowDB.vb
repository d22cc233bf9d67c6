' Configures the address column of four grids (SQL, MQTT, custom and URL) from the current
' DeviceType. Each method sets that column's visibility from membership in _visibleColumnIds, then
' takes its header and tooltip from one GetAddressColumn(DeviceType) record. _visibleColumnIds and
' DeviceType must be set before any method runs.
Option Explicit On
Option Strict On

Imports Core

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Device types whose address column may show; Array.IndexOf throws ArgumentNullException if
    ''' this is still Nothing.
    ''' </summary>
    Private _visibleColumnIds() As Integer
#Region "Show DB"
    Sub SqlShowDB()
        ' The column shows only when DeviceType is listed in _visibleColumnIds, and never when DeviceType is 12,
        ' even if 12 is listed.
        SqlGrid.Columns.Item(3).Visible = (Array.IndexOf(_visibleColumnIds, DeviceType) >= 0) And (Not (DeviceType = 12))
        ' Hides column 10 only when AgencyView is exactly 1; every other value shows it.
        SqlGrid.Columns.Item(10).Visible = (Not (AgencyView = 1))
        ' A visible value of 0 selects the HeadingCol/ToolTip pair, and any other value selects
        ' HeadingDis/Tip.
        If GetAddressColumn(DeviceType).visible = 0 Then
            SqlGrid.Columns.Item(3).HeaderCell.Value = GetAddressColumn(DeviceType).HeadingCol
            SqlGrid.Columns.Item(3).ToolTipText = GetAddressColumn(DeviceType).ToolTip
        Else
            SqlGrid.Columns.Item(3).HeaderCell.Value = GetAddressColumn(DeviceType).HeadingDis
            SqlGrid.Columns.Item(3).ToolTipText = GetAddressColumn(DeviceType).Tip
        End If
    End Sub

    Sub MqttShowDB()
        ' Same rule as the SQL grid, applied to column 5. For example, with _visibleColumnIds {3,
        ' 5}, DeviceType 5 gives IndexOf 1 and the column shows, while DeviceType 7 gives -1 and
        ' it hides.
        GetMqttGrid().Columns.Item(5).Visible = (Array.IndexOf(_visibleColumnIds, DeviceType) >= 0) And (Not (DeviceType = 12))
        If GetAddressColumn(DeviceType).visible = 0 Then
            GetMqttGrid().Columns.Item(5).HeaderCell.Value = GetAddressColumn(DeviceType).HeadingCol
            GetMqttGrid().Columns.Item(5).ToolTipText = GetAddressColumn(DeviceType).ToolTip
        Else
            GetMqttGrid().Columns.Item(5).HeaderCell.Value = GetAddressColumn(DeviceType).HeadingDis
            GetMqttGrid().Columns.Item(5).ToolTipText = GetAddressColumn(DeviceType).Tip
        End If
    End Sub

    Sub SmbShowDB()
        ' The custom grid keeps its address column at index 3, as the SQL grid does.
        CustomGrid.Columns.Item(3).Visible = (Array.IndexOf(_visibleColumnIds, DeviceType) >= 0) And (Not (DeviceType = 12))
        If GetAddressColumn(DeviceType).visible = 0 Then
            CustomGrid.Columns.Item(3).HeaderCell.Value = GetAddressColumn(DeviceType).HeadingCol
            CustomGrid.Columns.Item(3).ToolTipText = GetAddressColumn(DeviceType).ToolTip
        Else
            CustomGrid.Columns.Item(3).HeaderCell.Value = GetAddressColumn(DeviceType).HeadingDis
            CustomGrid.Columns.Item(3).ToolTipText = GetAddressColumn(DeviceType).Tip
        End If
    End Sub

    Sub UrlShowDB()
        ' The URL grid keeps its address column at index 4.
        GetUrlGrid().Columns.Item(4).Visible = (Array.IndexOf(_visibleColumnIds, DeviceType) >= 0) And (Not (DeviceType = 12))
        If GetAddressColumn(DeviceType).visible = 0 Then
            GetUrlGrid().Columns.Item(4).HeaderCell.Value = GetAddressColumn(DeviceType).HeadingCol
            GetUrlGrid().Columns.Item(4).ToolTipText = GetAddressColumn(DeviceType).ToolTip
        Else
            GetUrlGrid().Columns.Item(4).HeaderCell.Value = GetAddressColumn(DeviceType).HeadingDis
            GetUrlGrid().Columns.Item(4).ToolTipText = GetAddressColumn(DeviceType).Tip
        End If
    End Sub

#End Region

End Class
End Namespace
