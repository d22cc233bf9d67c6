Option Explicit On
Option Strict On

Imports Core

Namespace ParameterManager
Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Must be assigned before any ShowDB method runs, because Array.IndexOf throws on a Nothing
    ''' array.
    ''' </summary>
    Private _visibleColumnIds() As Integer
#Region "Show DB"
    Sub SqlShowDB()
        ' The column shows only when mGV is listed in _visibleColumnIds, and never when mGV is 12,
        ' even if 12 is listed.
        GetActiveDirGrid().Columns.Item(3).Visible = (Array.IndexOf(_visibleColumnIds, mGV) >= 0) And (Not (mGV = 12))
        ' Column 10 is hidden only when AgencyView is 1.
        GetActiveDirGrid().Columns.Item(10).Visible = (Not (AgencyView = 1))
        ' Header and tooltip are set even when the column stays hidden, so they are already
        ' correct once it becomes visible.
        If appL(mGV).visible = 0 Then
            GetActiveDirGrid().Columns.Item(3).HeaderCell.Value = appC(mGV).HeadingCol
            GetActiveDirGrid().Columns.Item(3).ToolTipText = appC(mGV).ToolTip
        Else
            GetActiveDirGrid().Columns.Item(3).HeaderCell.Value = appC(mGV).HeadingDis
            GetActiveDirGrid().Columns.Item(3).ToolTipText = appC(mGV).Tip
        End If
    End Sub

    Sub MqttShowDB()
        GetMqttGrid().Columns.Item(5).Visible = (Array.IndexOf(_visibleColumnIds, mGV) >= 0) And (Not (mGV = 12))
        If appL(mGV).visible = 0 Then
            GetMqttGrid().Columns.Item(5).HeaderCell.Value = appC(mGV).HeadingCol
            GetMqttGrid().Columns.Item(5).ToolTipText = appC(mGV).ToolTip
        Else
            GetMqttGrid().Columns.Item(5).HeaderCell.Value = appC(mGV).HeadingDis
            GetMqttGrid().Columns.Item(5).ToolTipText = appC(mGV).Tip
        End If
    End Sub

    Sub SmbShowDB()
        GetSmbGrid().Columns.Item(3).Visible = (Array.IndexOf(_visibleColumnIds, mGV) >= 0) And (Not (mGV = 12))
        If appL(mGV).visible = 0 Then
            GetSmbGrid().Columns.Item(3).HeaderCell.Value = appC(mGV).HeadingCol
            GetSmbGrid().Columns.Item(3).ToolTipText = appC(mGV).ToolTip
        Else
            GetSmbGrid().Columns.Item(3).HeaderCell.Value = appC(mGV).HeadingDis
            GetSmbGrid().Columns.Item(3).ToolTipText = appC(mGV).Tip
        End If
    End Sub

    Sub UrlShowDB()
        GetUrlGrid().Columns.Item(4).Visible = (Array.IndexOf(_visibleColumnIds, mGV) >= 0) And (Not (mGV = 12))
        If appL(mGV).visible = 0 Then
            GetUrlGrid().Columns.Item(4).HeaderCell.Value = appC(mGV).HeadingCol
            GetUrlGrid().Columns.Item(4).ToolTipText = appC(mGV).ToolTip
        Else
            GetUrlGrid().Columns.Item(4).HeaderCell.Value = appC(mGV).HeadingDis
            GetUrlGrid().Columns.Item(4).ToolTipText = appC(mGV).Tip
        End If
    End Sub

#End Region

End Class
End Namespace
