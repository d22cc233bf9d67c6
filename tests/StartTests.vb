Public Class StartTests
    <Fact>
    Public Sub StartShowsCatalogAndTemplates()
        Dim f = UiTest.StartMain()
        Assert.Equal(Core.Catalog.RowCount * (UBound(Core.Catalog.Groups) + 1), f.dtgparmodel.Rows.Count)
        Assert.Equal(Core.FormTemplates.RowCount * (UBound(Core.FormTemplates.Templates) + 1), f.dtgpartamodel.Rows.Count)
        Assert.StartsWith(Core.Catalog.Groups(0).Name, f.dtgparmodel.Rows(0).Cells(1).Value.ToString)
    End Sub
End Class
