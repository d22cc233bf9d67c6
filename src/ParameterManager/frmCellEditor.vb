Namespace ParameterManager
''' <summary>Edits the current cell of the main form's focused grid (the type-12 address editor).</summary>
Public Class frmCellEditor
    Inherits Form

    Private ReadOnly valueBox As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly okButton As New Button With {.Text = DialogResult.OK.ToString(), .DialogResult = DialogResult.OK, .Dock = DockStyle.Left}
    Private ReadOnly cancelButton1 As New Button With {.Text = DialogResult.Cancel.ToString(), .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(260, 56)
        Controls.AddRange(New Control() {okButton, cancelButton1, valueBox})
        AcceptButton = okButton
        CancelButton = cancelButton1
    End Sub

    ''' <summary>Shows the cell's value; OK writes the edited text back into the cell.</summary>
    Public Shadows Function ShowDialog() As DialogResult
        Dim c As Control = My.Forms.frmMain
        Do While TypeOf c Is ContainerControl AndAlso DirectCast(c, ContainerControl).ActiveControl IsNot Nothing
            c = DirectCast(c, ContainerControl).ActiveControl
        Loop
        Do While c IsNot Nothing AndAlso Not TypeOf c Is DataGridView
            c = c.Parent
        Loop
        Dim cell As DataGridViewCell = If(c Is Nothing, Nothing, DirectCast(c, DataGridView).CurrentCell)
        If cell Is Nothing Then Return DialogResult.None
        valueBox.Text = CStr(cell.Value)
        Dim result As DialogResult = MyBase.ShowDialog()
        ' The value also goes into the cell's open editor, so leaving the cell keeps it.
        If result = DialogResult.OK Then cell.Value = valueBox.Text : cell.DataGridView.RefreshEdit()
        Return result
    End Function
End Class
End Namespace
