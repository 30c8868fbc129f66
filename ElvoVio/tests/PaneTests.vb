Imports ElvoVio

<Collection("pane")>
Public Class PaneTests
    Private ReadOnly F As PaneFixture

    Public Sub New(fixture As PaneFixture)
        F = fixture
    End Sub

    <Fact>
    Public Sub PaneLoadsAndFillsCategoriesAndMaterialsFromTheModel()
        ' Each step goes through F.UI so it runs on the pane's UI thread; the Action overload also
        ' settles queued events before the categories list is read, while the Func overload
        ' returns without settling.
        F.UI(Sub() F.Pane.TabControl.SelectedTab = F.Pane.TabCategories)
        Dim names = F.UI(Function() categories.Categories.Select(Function(c) c.Name).ToList())
        Assert.Contains("Floors", names)
        F.UI(Sub() F.Pane.TabControl.SelectedTab = F.Pane.TabMaterials)
        Dim rows = F.UI(Function() materials.Materials.Select(Function(m) m.Name).ToList())
        Assert.Contains(rows, Function(n) n.Contains("Concrete"))
    End Sub
End Class
