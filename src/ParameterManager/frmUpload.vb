Imports Core

Namespace ParameterManager
''' <summary>Upload window: sends the parameter file written last (AppState.FilePath) to the box.</summary>
Public Class frmUpload
    Inherits Form

    Private ReadOnly fileBox As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Top}
    Private ReadOnly sendButton As New Button With {.Text = DialogResult.OK.ToString(), .Dock = DockStyle.Bottom}

    Public Sub New()
        ClientSize = New Size(400, 56)
        Controls.AddRange(New Control() {sendButton, fileBox})
        ' The path is reread from AppState.FilePath on every visibility change, hiding included,
        ' so the box shows the file that was current when the window was last shown.
        AddHandler VisibleChanged, Sub() fileBox.Text = AppState.FilePath
        ' Sending uses the text shown in the box, not a fresh read of AppState.FilePath.
        AddHandler sendButton.Click, Sub() My.Forms.frmMain.UploadToBox(fileBox.Text)
    End Sub
End Class
End Namespace
