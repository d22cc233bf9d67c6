Namespace ParameterManager
''' <summary>Shows the program's settings (My.Settings, from App.exe.config).</summary>
Public Class SettingsWindow
    Inherits Form

    Public Sub New()
        ClientSize = New Size(360, 300)
        Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = My.Settings})
    End Sub
End Class
End Namespace
