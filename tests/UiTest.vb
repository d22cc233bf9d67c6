<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: the main form started as My.Application starts it, and an answer for the next
''' message box (a WinForms timer presses its button while the box runs its own loop).
''' </summary>
Module UiTest
    Public Function StartMain() As ParameterManager.frmMain
        Dim f As ParameterManager.frmMain = My.MyProject.Forms.frmMain
        If Not f.Visible Then f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Answers the next message box by pressing the button with this text (e.g. "Yes"). The result
    ''' stops the wait and gives the answered box's title.
    ''' </summary>
    Public Function AnswerNext(ByVal buttonText As String) As Func(Of String)
        Dim title As String = Nothing
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each w As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToArray()
                                   For Each b In w.Controls.OfType(Of Button)()
                                       If b.Text.Replace("&", "") = buttonText Then t.Stop() : title = w.Text : b.PerformClick() : Return
                                   Next
                               Next
                           End Sub
        t.Start()
        Return Function()
                   t.Stop()
                   Return title
               End Function
    End Function
End Module
