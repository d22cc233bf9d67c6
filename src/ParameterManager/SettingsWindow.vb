Namespace ParameterManager
''' <summary>Shows and edits the program's settings (My.Settings, saved on exit).</summary>
Public Class SettingsWindow
    Inherits Form

    Public Sub New()
        ClientSize = New Size(360, 300)
        Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = My.Settings})
    End Sub
End Class
End Namespace
