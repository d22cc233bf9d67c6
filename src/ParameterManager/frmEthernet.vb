Namespace ParameterManager
''' <summary>Ethernet send window: cboSendData lists the tag names loaded from a tag file.</summary>
Public Class frmEthernet
    Inherits Form

    Friend ReadOnly cboSendData As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}

    Public Sub New()
        ClientSize = New Size(300, 30)
        Controls.Add(cboSendData)
    End Sub
End Class
End Namespace
