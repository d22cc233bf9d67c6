' Declares, as part of the main form class, a small value type for describing combo-style
' controls. It also declares the fields that hold the form's menu items, buttons, a combo box with
' its label, a toolstrip button, and the text, combo and check-box columns of its grids. No logic
' runs here. Because every field is WithEvents, any method of the class may attach to its events
' with a Handles clause, and assigning a new object to a field moves those handlers to it.
Imports System.Math
Imports System.Convert
Imports Microsoft.VisualBasic.Strings
Imports System.Reflection.Emit
Imports System.Threading.Timer
Imports System.Net.WebRequestMethods
Imports System.Net.NetworkInformation
Imports System.Runtime.CompilerServices
Namespace ParameterManager

    Partial Public Class frmMain
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' COMBOXTYPE is a Structure, so assigning one to another copies its four fields, but the
        ''' Items array is a reference and stays shared between the copies. Until they are assigned,
        ''' Items and Tags are Nothing, so code must set them before indexing or reading them.
        ''' </summary>
        Structure COMBOXTYPE
            Dim CtrlType As Integer
            Dim UsingNum As Integer
            Dim Tags As String
            Dim Items As String()
        End Structure

        ' Menu Strip start 
        Friend WithEvents MenuRestore As System.Windows.Forms.ToolStripMenuItem
        ''' <summary>
        ''' The menu item and separator fields hold Nothing until an object is assigned to them, so
        ''' any method touching them earlier raises a NullReferenceException.
        ''' </summary>
        Friend WithEvents MenuFtpSwitch As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuSeparator11 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents MenuReboot As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuHelpAboutSeparator As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents MenuLanguage As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents MenuHelpAbout As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents AppMenuStrip As System.Windows.Forms.MenuStrip
        'Menu Strip end

        Friend WithEvents UrlDataModeCombo As System.Windows.Forms.ComboBox
        Friend WithEvents UrlDataModeLabel As System.Windows.Forms.Label
        Friend WithEvents Column12 As System.Windows.Forms.DataGridViewTextBoxColumn
        ''' <summary>
        ''' A DataGridViewComboBoxColumn cell whose value is not among the column's items raises the
        ''' grid's DataError event when shown, so values written into these combo columns must match
        ''' one of their items.
        ''' </summary>
        Friend WithEvents ComboColumn1 As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents ComboColumn7 As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents ComboColumn8 As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents TextColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column8Combo As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents Column9 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column10 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column11 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents TextColumn9 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column18 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column19 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column20 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column21 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column22 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column24 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents IconDataCheck As System.Windows.Forms.ToolStripButton
        Friend WithEvents UrlSerClearCaButton As System.Windows.Forms.Button
        Friend WithEvents UrlSerDownCaButton As System.Windows.Forms.Button
        Friend WithEvents UrlClearCaButton As System.Windows.Forms.Button
        Friend WithEvents UrlDownCaButton As System.Windows.Forms.Button
        Friend WithEvents TextColumn12 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents Column13 As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents ComboColumn5 As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents TextColumn13 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents TextColumn15 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ComboColumn9 As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents Column23 As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents Column25 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ComboColumn10 As System.Windows.Forms.DataGridViewComboBoxColumn
        Friend WithEvents TextColumn25 As System.Windows.Forms.DataGridViewTextBoxColumn
        ''' <summary>
        ''' A check-box column cell can hold Nothing on a row where no value was set, so code
        ''' reading it should handle that as well as True and False.
        ''' </summary>
        Friend WithEvents CheckColumn2 As System.Windows.Forms.DataGridViewCheckBoxColumn
        Friend WithEvents TextColumn31 As System.Windows.Forms.DataGridViewTextBoxColumn
    End Class

End Namespace
