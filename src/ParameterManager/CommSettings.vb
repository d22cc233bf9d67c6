Namespace ParameterManager
''' <summary>Communication settings of the controller, read by ValidateAndCollect (selected indexes and texts).</summary>
Public Class CommSettings
    Inherits Form

    ''' <summary>
    ''' Each NumberCombo list holds 0 to count - 1, so this one offers 0 to 255 and its
    ''' SelectedIndex equals the chosen number.
    ''' </summary>
    Friend ReadOnly cmb_PCAddress As ComboBox = NumberCombo(256)
    Friend ReadOnly cmbMasterAddress As ComboBox = NumberCombo(256)
    Friend ReadOnly cmbUnitType As ComboBox = NumberCombo(4)
    ''' <summary>
    ''' A count of 0 makes this list empty, and the constructor then adds the rate texts, so the
    ''' index picks a rate rather than being it: index 3 is 9600.
    ''' </summary>
    Friend ReadOnly cmbBaudrate1 As ComboBox = NumberCombo(0)
    Friend ReadOnly cmbDemandTime1 As ComboBox = NumberCombo(4)
    Friend ReadOnly cmbPulseWidth1 As ComboBox = NumberCombo(4)
    Friend ReadOnly cmbRingSelectCoil1 As ComboBox = NumberCombo(2)
    Friend ReadOnly cmbCriticalAlarm1 As ComboBox = NumberCombo(2)
    Friend ReadOnly cmbChecksum1 As New CheckBox
    Friend ReadOnly cmbAutoDST1 As New CheckBox
    Friend ReadOnly txtRetryTime1 As New TextBox
    Friend ReadOnly txtDemandTime1 As New TextBox
    Friend ReadOnly txtDelayPort0 As New TextBox

    Public Sub New()
        Text = Resources.UiStrings.CommTitle
        cmbBaudrate1.Items.AddRange(New String() {"1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Dim okButton As New Button With {.Text = DialogResult.OK.ToString(), .DialogResult = DialogResult.OK}
        ' The order must match UiStrings.CommLabels, since row i pairs label i with input i, so
        ' CommLabels needs at least 13 entries.
        Dim inputs() As Control = {cmb_PCAddress, cmbMasterAddress, cmbUnitType, cmbBaudrate1, cmbDemandTime1, txtDemandTime1,
            cmbPulseWidth1, cmbRingSelectCoil1, cmbCriticalAlarm1, cmbChecksum1, cmbAutoDST1, txtRetryTime1, txtDelayPort0}
        Dim table As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
        For i As Integer = 0 To inputs.Length - 1
            table.Controls.Add(New Label With {.Text = Resources.UiStrings.CommLabels(i), .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, i)
            table.Controls.Add(inputs(i), 1, i)
        Next
        ' The button takes the row after the last input, which is row 13.
        table.Controls.Add(okButton, 1, inputs.Length)
        ClientSize = New Size(300, 400)
        Controls.Add(table)
        AcceptButton = okButton
        ' Escape also clicks okButton, so the dialog closes with OK either way.
        CancelButton = okButton
    End Sub

    ''' <summary>Drop-down list of the numbers 0 to count - 1, so an item's index is its value.</summary>
    Private Shared Function NumberCombo(ByVal count As Integer) As ComboBox
        ' DropDownList accepts only listed items, and SelectedIndex stays -1 until one is picked.
        Dim cmb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        ' A count of 0 or less adds no items.
        For n As Integer = 0 To count - 1
            cmb.Items.Add(n.ToString)
        Next
        Return cmb
    End Function
End Class
End Namespace
