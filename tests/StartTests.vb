''' <summary>
''' Checks the started main form's grids, one block of RowCount rows per catalog group and per form
''' template, and that exit asks first: No and Cancel keep the form shown, while Yes leaves the
''' close uncancelled.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartShowsCatalogAndTemplates()
        Dim f = UiTest.StartMain()
        Assert.Equal(Core.Catalog.RowCount * (UBound(Core.Catalog.Groups) + 1), f.dtgparmodel.Rows.Count)
        Assert.Equal(Core.FormTemplates.RowCount * (UBound(Core.FormTemplates.Templates) + 1), f.dtgpartamodel.Rows.Count)
        Assert.StartsWith(Core.Catalog.Groups(0).Name, f.dtgparmodel.Rows(0).Cells(1).Value.ToString)
    End Sub
End Class

Public Class ExitTests
    <Fact>
    Public Sub ExitAsksAndOnlyYesCloses()
        Dim f = UiTest.StartMain()
        UiTest.AnswerNext("No")
        f.ExitMenuItem.PerformClick()
        Assert.True(f.Visible)
        UiTest.AnswerNext("Cancel")
        f.ExitMenuItem.PerformClick()
        Assert.True(f.Visible)
        ' Yes lets the close go on (FinalizeApp would then end the process, so the handler is asked directly).
        Dim e As New FormClosingEventArgs(CloseReason.UserClosing, False)
        UiTest.AnswerNext("Yes")
        ' ConfirmClose is private, so reflection calls it with the form as sender and the closing
        ' event data.
        GetType(ParameterManager.frmMain).GetMethod("ConfirmClose", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f, e})
        Assert.False(e.Cancel)
    End Sub
End Class
