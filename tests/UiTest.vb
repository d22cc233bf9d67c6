<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: the main form started as My.Application starts it, and an answer for the next
''' message box (a WinForms timer presses its button while the box runs its own loop).
''' </summary>
Module UiTest
    Private _answer As String

    Public Function StartMain() As ParameterManager.frmMain
        Dim f As ParameterManager.frmMain = My.MyProject.Forms.frmMain
        If Not f.Visible Then f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Answers the next message box by pressing the button with this text (e.g. "Yes").</summary>
    Public Sub AnswerNext(ByVal buttonText As String)
        _answer = buttonText
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each w As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToArray()
                                   For Each b As Control In w.Controls
                                       If TypeOf b Is Button AndAlso b.Text.Replace("&", "") = _answer Then
                                           t.Stop()
                                           CType(b, Button).PerformClick()
                                           Return
                                       End If
                                   Next
                               Next
                           End Sub
        t.Start()
    End Sub
End Module
