' Materials tab: take-off, resource filters, mapping, find, isolate, LCA profile, database refresh.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports ElvoVio
Imports Syncfusion.WinForms.DataGrid

''' <summary>
''' xUnit runs the tests of one collection one after another and hands them the same PaneFixture,
''' which matters because these tests change shared state (the materials list, userMappings,
''' selectedUnits, MaptoFilter, the active model) and put it back before they end.
''' </summary>
<Collection("pane")>
Public Class MaterialsTests
    Private ReadOnly F As PaneFixture

    Public Sub New(fixture As PaneFixture)
        F = fixture
    End Sub

    ''' <summary>Opens the Materials tab and runs "Refresh materials" with every category at its defaults;
    ''' returns the dialogs the pane showed.</summary>
    Private Function TakeOff(Optional prepare As Action = Nothing) As List(Of String)
        ' The category refresh comes first and prepare runs between it and the materials refresh,
        ' so any change prepare makes to the categories, such as turning a family's Split off, is
        ' in place when the materials are taken off.
        F.UI(Sub()
                 F.Pane.TabControl.SelectedTab = F.Pane.TabCategories
                 F.Pane.tsbCategories.PerformClick()
             End Sub)
        If prepare IsNot Nothing Then F.UI(prepare)
        F.UI(Sub()
                 F.Pane.TabControl.SelectedTab = F.Pane.TabMaterials
                 F.Pane.tsbMaterials.PerformClick()
             End Sub)
        Return F.TakeDialogs()
    End Function

    Private Function Row(category As String, name As String) As MaterialInfo
        ' Single throws when no row or more than one row has this category and name, so a missing
        ' or duplicated row fails the test here.
        Return F.UI(Function() materials.Materials.Single(Function(m) m.Category = category AndAlso m.Name = name))
    End Function

    ''' <summary>A user's mouse click on the grid cell that shows the record in the given column.</summary>
    Private Sub ClickCell(record As Object, column As String, Optional button As MouseButtons = MouseButtons.Left)
        ' Every top-level group is expanded in its own UI call before the row is resolved, so the
        ' record has a row in the table control to click.
        F.UI(Sub()
                 Dim g = F.Pane.SfDataGrid2
                 For Each grp As Syncfusion.Data.Group In g.View.TopLevelGroup.Groups
                     g.ExpandGroup(grp)
                 Next
             End Sub)
        F.UI(Sub()
                 Dim g = F.Pane.SfDataGrid2, tc = g.TableControl
                 ' The resolved index is shifted down by one to the table control's row numbering,
                 ' so a resolver index of 5 becomes row 4.
                 Dim r = DataGridIndexResolver.ResolveToRowIndex(tc, record) - 1
                 Dim names = g.Columns.Cast(Of GridColumn).Select(Function(x) x.MappingName).ToList()
                 ' Columns beyond the mapped ones are taken to sit at the left. With 10 table
                 ' columns, 8 mapped names and "Name" at index 1, c is 10 - 8 + 1 = 3. An unknown
                 ' name gives IndexOf -1 and lands one column to the left of the mapped ones.
                 Dim c = tc.ColumnCount - names.Count + names.IndexOf(column)
                 Dim rect = tc.GetCellDisplayRectangle(c, r, False)
                 ' The click point is 2 pixels inside the cell's top-left corner, with a click
                 ' count of 1.
                 Dim args As New DataGridViewCellMouseEventArgs(c, r, 2, 2, New MouseEventArgs(button, 1, rect.X + 2, rect.Y + 2, 0))
                 ' Only a left click moves the current cell, so a right click keeps the rows
                 ' already selected for the context menu.
                 If button = MouseButtons.Left Then tc.CurrentCell = tc(c, r)
                 ' Mouse-down is raised before click, the order a real mouse gives.
                 Invoke(tc, "OnCellMouseDown", args)
                 Invoke(tc, "OnCellMouseClick", args)
             End Sub)
    End Sub

    Private Shared Sub Invoke(target As Object, method As String, ParamArray args As Object())
        ' This takes the first non-public instance method with that name and parameter count, so
        ' overloads with the same count go by GetMethods order. First throws when none matches.
        target.GetType().GetMethods(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).First(Function(m) m.Name = method AndAlso m.GetParameters().Length = args.Length).Invoke(target, args)
    End Sub

    <Fact>
    Public Sub TakeOffFillsTheGridAndKeepsNameAndUnitEdits()
        TakeOff()
        Dim brick = Row("EW Walls", "Brick")
        ' Two walls carry this material, so the merged row counts 2.
        Assert.Equal(2, brick.Count)
        Dim shown = F.UI(Function() F.Pane.SfDataGrid2.View.Records.Select(Function(r) r.Data).ToList())
        Assert.Contains(brick, shown)
        ' The user renames the material in its cell and sets the unit to Skip.
        ClickCell(brick, "Name")
        F.UI(Sub()
                 Dim tc = F.Pane.SfDataGrid2.TableControl
                 ' Text is put into the open editor and EndEdit commits it. The asserts below read
                 ' the same MaterialInfo that Row returned, which shows the grid edits that object
                 ' in place.
                 tc.EditingControl.Text = "Facing brick"
                 tc.EndEdit()
             End Sub)
        ClickCell(brick, "Unit")
        F.UI(Sub()
                 ' The unit editor is found as the only visible ComboBox in the table control, and
                 ' Single fails if none or several are visible.
                 Dim combo = F.Pane.SfDataGrid2.TableControl.Controls.OfType(Of ComboBox).Single(Function(c) c.Visible)
                 combo.SelectedIndex = combo.Items.IndexOf("Skip")
             End Sub)
        Assert.Equal("Facing brick", brick.Name)
        Assert.Equal("Skip", brick.Unit)
    End Sub

    ' The Count cell's tooltip as the pane fills it when the mouse enters the cell.
    Private Function CountToolTip(record As MaterialInfo, units As String) As String
        Dim text = ""
        ' The handler joins the text of every tooltip item with spaces, so a number can be found
        ' anywhere in the tooltip.
        Dim handler As EventHandler(Of Events.ToolTipOpeningEventArgs) = Sub(s, e) text = String.Join(" ", e.ToolTipInfo.Items.Select(Function(i) i.Text))
        ' selectedUnits is shared state, so it is saved here and put back after the tooltip has
        ' been raised.
        Dim saved = F.UI(Function() selectedUnits)
        ClickCell(record, "Family")
        F.UI(Sub()
                 selectedUnits = units
                 AddHandler F.Pane.SfDataGrid2.ToolTipOpening, handler
                 Dim g = F.Pane.SfDataGrid2, tc = g.TableControl
                 Dim names = g.Columns.Cast(Of GridColumn).Select(Function(x) x.MappingName).ToList()
                 ' Mouse-enter on the Count cell is raised directly, with the same column and row
                 ' offsets ClickCell uses.
                 Invoke(tc, "OnCellMouseEnter", New DataGridViewCellEventArgs(tc.ColumnCount - names.Count + names.IndexOf("Count"), DataGridIndexResolver.ResolveToRowIndex(tc, record) - 1))
                 ' The handler comes off in the same UI call, so later tooltips don't write into
                 ' this text.
                 RemoveHandler g.ToolTipOpening, handler
                 selectedUnits = saved
             End Sub)
        Return text
    End Function

    <Fact>
    Public Sub TakeOffConvertsFeetAndGroupsSplitRowsByTypeMarkAndLayer()
        TakeOff()
        ' Two exterior walls (type mark EW) merge per material: 2 × 322.92 + 258.33 sq ft, layer 100 mm.
        Dim brick = Row("EW Walls", "Brick")
        ' Volume follows from area and layer: 54 × 0.1 m gives 5.4.
        Assert.Equal({2.0, 54.0, 5.4, 100.0}, {brick.Count, Math.Round(brick.Area, 2), Math.Round(brick.Volume, 2), brick.Thickness})
        Assert.Equal(200.0, Row("EW Walls", "Concrete C30/37").Thickness)
        ' No type mark: "Unclassified Walls"; the gypsum layer is 12.5 mm, the column's 94 mm comes from volume / area.
        Assert.Equal(12.0, Row("Unclassified Walls", "Gypsum board").Thickness)
        Dim column = Row("Structural Columns", "Concrete C30/37")
        Assert.Equal({94.0, 3.0}, {column.Thickness, column.Length})
        Assert.Equal(450.0, Row("Structural Foundations", "Concrete C30/37").Thickness)
        Dim railing = Row("Railings", "Structural steel")
        ' The railing is measured by length, 10 in metric units. The tooltip below turns it into
        ' feet: 10 / 0.3048 = 32.808, shown as 32.81.
        Assert.Equal({"Length", "10"}, {railing.Unit, railing.Length.ToString()})
        ' The Count tooltip in US units shows the railing's 32.81 ft.
        Assert.Contains("32.81", CountToolTip(railing, "Imperial"))
    End Sub

    <Fact>
    Public Sub UnsplitFamilyGivesOneRowPerElementNamedAfterIt()
        TakeOff(Sub()
                    Dim walls = categories.Categories.Single(Function(c) c.Name = "Walls")
                    ' Split is turned off only for this family, after the categories are refreshed
                    ' and before the take-off.
                    walls.Families.Single(Function(x) x.Name = "Exterior - Brick on Concrete").Split = False
                End Sub)
        Try
            Dim rows = F.UI(Function() materials.Materials.Where(Function(m) m.Category = "EW Walls").ToList())
            Dim row = Assert.Single(rows)
            Assert.True(row.Composite)
            Assert.Equal("Exterior - Brick on Concrete", row.Name)
            ' Area and Volume parameters of both walls, thickness from the type's Width (1.476 ft).
            Assert.Equal({2.0, 54.0, 24.3, 450.0}, {row.Count, Math.Round(row.Area, 2), Math.Round(row.Volume, 2), row.Thickness})
        Finally
            ' A default take-off in Finally restores the split rows for the tests that follow,
            ' even when an assert above fails.
            TakeOff()
        End Try
    End Sub

    <Fact>
    Public Sub TakeOffKeepsSystemWallsBesideAFamilyWhatFollowsAnExcludedNameAndLinkedTypes()
        ' A model of its own and its link (tests/model/edge.json), the active document for this test.
        Dim edge As New UIApplication(New Autodesk.Revit.ApplicationServices.Application())
        edge.OpenAndActivateDocument(Path.Combine(F.RepoRoot, "ElvoVio", "tests", "model", "edge.json"))
        ' Single requires the model to open exactly one linked document.
        Dim link = edge.Application.Documents.Cast(Of Document).Single(Function(d) d.IsLinked)
        Try
            ' UIApplication.Current is shared. Finally sets it back to the fixture's application
            ' before the default take-off, so that take-off reads the usual model.
            F.UI(Sub() UIApplication.Current = edge)
            TakeOff(Sub()
                        ' Every floor family is left unsplit, and the link is selected, so its
                        ' elements are taken off too.
                        For Each family In categories.Categories.Single(Function(c) c.Name = "Floors").Families
                            family.Split = False
                        Next
                        selectedLinkedDocuments = New List(Of Document) From {link}
                    End Sub)
            ' The loaded wall family and the system wall type, which has no function, are both counted.
            Dim walls = F.UI(Function() categories.Categories.Single(Function(c) c.Name = "Walls"))
            ' The family has no function and the system wall type reports "Unclassified". Both
            ' count toward the category's 2.
            Assert.Equal({"Precast Wall Panel/", "Cavity Wall/Unclassified"}, walls.Families.Select(Function(x) x.Name & "/" & x.Func))
            Assert.Equal(2, walls.Count)
            ' The wall's air layer is left out, its brick after it is not.
            Assert.Equal(100.0, Row("CA Walls", "Brick").Thickness)
            ' The unsplit floor named Air is left out, the floors after it are not; the one without a type has none.
            Assert.Equal("Slab 200", Row("Floors", "Slab 200").Type)
            ' Element 305's row is found through its elements, because it has no type to find it
            ' by.
            Assert.Equal("", F.UI(Function() materials.Materials.Single(Function(m) m.Elements.Any(Function(e) e.Id.IntegerValue = 305)).Type))
            ' Linked elements take their family, type and type mark from their own model.
            Dim column = Row("Structural Columns", "Concrete C25/30")
            Assert.Equal({"Concrete-Round-Column", "D300"}, {column.Family, column.Type})
            Dim wall = Row("LW Walls", "Concrete C25/30")
            Assert.Equal({"Basic Wall", "Linked Wall"}, {wall.Family, wall.Type})
        Finally
            F.UI(Sub() UIApplication.Current = F.UIApp)
            TakeOff()
        End Try
    End Sub

    Private Function ResourceNames() As List(Of String)
        ' Names come in collection order, and Assert.Equal on sequences compares that order too.
        Return F.UI(Function() ResourceCollection.Select(Function(r) r.ResourceItem).ToList())
    End Function

    Private Sub Pick(combo As Syncfusion.WinForms.ListView.SfComboBox, key As String)
        ' Each data item's Key is read late-bound. A key that matches nothing gives FindIndex -1,
        ' which clears the selection.
        combo.SelectedIndex = CType(combo.DataSource, IEnumerable).Cast(Of Object).ToList().FindIndex(Function(o) CStr(CallByName(o, "Key", CallType.Get)) = key)
    End Sub

    <Fact>
    Public Sub ResourceFiltersNarrowTheLibrary()
        Try
            F.UI(Sub() Pick(F.Pane.cbEpd, "IBU"))
            ' One filter leaves two resources, and the material filter below narrows them further,
            ' so the filters combine.
            Assert.Equal({"Glulam beams and columns, spruce", "Gypsum board, 12.5 mm"}, ResourceNames())
            F.UI(Sub() Pick(F.Pane.cbMaterial, "gypsum"))
            Assert.Equal({"Gypsum board, 12.5 mm"}, ResourceNames())
            F.UI(Sub()
                     Pick(F.Pane.cbEpd, "")
                     Pick(F.Pane.cbMaterial, "")
                     Pick(F.Pane.cbEnvironment, "manufacturer")
                     F.Pane.cbAssembly.Checked = True
                 End Sub)
            Assert.Equal({"Double glazing unit, argon filled"}, ResourceNames())
            F.UI(Sub()
                     F.Pane.cbAssembly.Checked = False
                     Pick(F.Pane.cbEnvironment, "")
                     ' Two countries checked: only resources listing both stay.
                     For Each c In CType(F.Pane.cbCountries.DataSource, IEnumerable).Cast(Of ResourceCountries).Where(Function(x) x.Key = "US" OrElse x.Key = "GB")
                         F.Pane.cbCountries.CheckedItems.Add(c)
                     Next
                     ' OnValidating is raised by reflection so the combo applies its checked
                     ' countries, as it would when focus leaves it.
                     Invoke(F.Pane.cbCountries, "OnValidating", New System.ComponentModel.CancelEventArgs())
                 End Sub)
            Assert.Equal({"Aluminium profile, extruded, 1.2 kg/m", "Bitumen roofing membrane, 2 layers", "Clay brick masonry", "Door, internal, generic", "Plasterboard, 15 mm", "Sawn timber, softwood, kiln dried"}, ResourceNames())
            ' Clear filters with the countries still checked and an EPD picked leaves no filter behind.
            F.UI(Sub()
                     Pick(F.Pane.cbEpd, "IBU")
                     ' ClearFilters runs while an EPD is picked and countries are checked.
                     F.Pane.ClearFilters()
                 End Sub)
            Dim cleared = ResourceNames()
            ' Filtering again after the clear must give the same list, which proves the clear left
            ' nothing behind.
            F.UI(Sub() F.Pane.ApplyFilter(True))
            Assert.Equal(ResourceNames(), cleared)
            ' The domain filter (Settings, LCA database): the EPD domain leaves the resources carrying it.
            F.UI(Sub()
                     F.Pane.cbCountries.CheckedItems.Clear()
                     Invoke(F.Pane.cbCountries, "OnValidating", New System.ComponentModel.CancelEventArgs())
                     ' MaptoFilter is shared, and Finally sets it back to "LCA".
                     MaptoFilter = "EPD"
                     F.Pane.ApplyFilter(True)
                 End Sub)
            Assert.Equal(6, ResourceNames().Count)
        Finally
            F.UI(Sub()
                     MaptoFilter = "LCA"
                     F.Pane.ClearFilters()
                     F.Pane.cbAssembly.Checked = False
                 End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub MapColumnMapsAResourceKeptOnTheNextTakeOffAndRemoveMappingClearsIt()
        TakeOff()
        ' Mappings saved by earlier runs are cleared, so only the one made here is applied on the
        ' next take-off.
        F.UI(Sub() userMappings.Clear())
        Dim glass = Row("Curtain Panels", "Glass")
        ClickCell(glass, "Map")
        ' Clicking the Map cell opens exactly one Mappings form.
        Dim form = F.UI(Function() Application.OpenForms.OfType(Of Mappings).Single())
        F.UI(Sub()
                 Dim combo = form.cbResources
                 ' Choosing a resource is all it takes: the form disposes itself and the row gets
                 ' the resource's ID.
                 combo.SelectedIndex = CType(combo.DataSource, IEnumerable).Cast(Of ResourceInfo).ToList().FindIndex(Function(r) r.ResourceItem.StartsWith("Double glazing"))
             End Sub)
        Assert.True(form.IsDisposed)
        Assert.Equal("b4a67a9d1ae0206a73cd3146", glass.ResourceId)
        ' The user mapping is applied to the same row of the next take-off.
        TakeOff()
        glass = Row("Curtain Panels", "Glass")
        Assert.Equal({"b4a67a9d1ae0206a73cd3146", "Double glazing unit, argon filled"}, {glass.ResourceId, glass.MappedMaterial})
        Assert.True(glass.Mapped)
        ' Right click on the Mapped column, "Remove mapping".
        ClickCell(glass, "MappedMaterial", MouseButtons.Right)
        ' Item 0 of the record context menu is the remove-mapping command.
        F.UI(Sub() F.Pane.SfDataGrid2.RecordContextMenu.Items(0).PerformClick())
        Assert.Equal("", glass.ResourceId)
        ' The cleared mapping has to stay cleared through a fresh take-off.
        TakeOff()
        Assert.Equal("", Row("Curtain Panels", "Glass").ResourceId)
    End Sub

    ' Selects the element in the model, as the user picks it.
    Private Sub SelectInModel(id As Integer)
        ' SetElementIds replaces the whole model selection with this single element.
        F.UI(Sub() F.UIApp.ActiveUIDocument.Selection.SetElementIds({New ElementId(id)}))
    End Sub

    ' Picks the element in the model and runs "Find matching rows"; returns the selected rows as category/name.
    Private Function Find(id As Integer) As List(Of String)
        SelectInModel(id)
        F.UI(Sub() F.Pane.tsbMaterialsFind.PerformClick())
        ' A successful find shows no dialog.
        Assert.Empty(F.TakeDialogs())
        ' Rows are sorted so the comparison does not depend on the order the grid selected them
        ' in.
        Return F.UI(Function() F.Pane.SfDataGrid2.SelectedItems.Cast(Of MaterialInfo).Select(Function(m) m.Category & "/" & m.Name).OrderBy(Function(n) n).ToList())
    End Function

    <Fact>
    Public Sub FindMatchingRowsSelectsTheRowsOfTheElementPickedInTheModel()
        TakeOff()
        Assert.Equal({"EW Walls/Brick", "EW Walls/Concrete C30/37", "EW Walls/Mineral wool insulation"}, Find(301))
        ' The group holding them is the one expanded.
        Dim visible = F.UI(Function() Enumerable.Range(1, F.Pane.SfDataGrid2.TableControl.RowCount).Select(Function(r) DataGridIndexResolver.ResolveToRecordIndex(F.Pane.SfDataGrid2.TableControl, r)).Where(Function(i) i >= 0).Select(Function(i) CType(F.Pane.SfDataGrid2.View.Records(i).Data, MaterialInfo).Category).Distinct().ToList())
        Assert.Equal({"EW Walls"}, visible)
    End Sub

    <Fact>
    Public Sub FindMatchingRowsOfACurtainWallWithoutMullionsOrWithAWallForItsFirstPanel()
        TakeOff()
        ' The stand-in's curtain grid of wall 304, changed for this test only.
        Dim grid = F.UI(Function() CType(F.UIApp.ActiveUIDocument.Document.GetElement(New ElementId(304)), Wall).CurtainGrid)
        ' The lambda returns the grid's own private lists, so Clear, AddRange, Insert and
        ' RemoveAll below change wall 304 itself.
        Dim ids = Function(name As String) CType(grid.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(grid), List(Of ElementId))
        Dim mullions = ids("mullionIds").ToList()
        Try
            ' With no mullions, the find gives the panel's material.
            ids("mullionIds").Clear()
            Assert.Equal({"Curtain Panels/Glass"}, Find(304))
            ids("mullionIds").AddRange(mullions)
            ' Element 303 becomes the first panel, and with it the find gives the mullion row.
            ids("panelIds").Insert(0, New ElementId(303))
            Assert.Equal({"Curtain Wall Mullions/Aluminium"}, Find(304))
        Finally
            ids("panelIds").RemoveAll(Function(i) i.IntegerValue = 303)
            ' Mullions are added back only when the list is empty, so a failure after the restore
            ' above does not add them twice.
            If ids("mullionIds").Count = 0 Then ids("mullionIds").AddRange(mullions)
        End Try
    End Sub

    <Fact>
    Public Sub IsolateMaterialsIsolatesTheSelectedRowsInTheActiveView()
        TakeOff()
        Dim floor = Row("Floors", "Concrete C30/37")
        ' A left click makes the floor row current, and that row is the one the isolate button
        ' acts on.
        ClickCell(floor, "Family")
        Dim view = F.UI(Function() F.UIApp.ActiveUIDocument.ActiveView)
        ' The first click isolates the row's elements: 305 stays visible and 301 is hidden.
        F.UI(Sub() F.Pane.tsbIsolateMaterials.PerformClick())
        Assert.True(F.UI(Function() view.IsInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate)))
        Assert.True(view.IsElementVisibleInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate, New ElementId(305)))
        Assert.False(view.IsElementVisibleInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate, New ElementId(301)))
        ' A second click turns isolation off.
        F.UI(Sub() F.Pane.tsbIsolateMaterials.PerformClick())
        Assert.False(F.UI(Function() view.IsInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate)))
        ' Called inside a transaction its caller holds, isolating works in that transaction.
        F.UI(Sub()
                 ' The caller holds the transaction. HighlightElements must report success inside
                 ' it, and the isolation must survive the commit.
                 Using t As New Transaction(F.UIApp.ActiveUIDocument.Document, "Caller")
                     t.Start()
                     Assert.True(HighlightElements("Materials", F.UIApp.ActiveUIDocument, floor.Elements))
                     t.Commit()
                 End Using
             End Sub)
        Assert.True(F.UI(Function() view.IsInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate)))
        ' The highlight is reset so the view leaves temporary mode for the tests that follow.
        F.UI(Sub() ResetHighlight(F.UIApp.ActiveUIDocument))
    End Sub

    <Fact>
    Public Sub LcaProfileShowsTheServicePageOfTheMappedResource()
        ' The profile page needs a logged-in session, so a failed login stops the test here.
        Assert.NotNull(New Seltator.Interface().ApiLogin(PaneFixture.UserName, PaneFixture.Password))
        TakeOff()
        Dim concrete = Row("Floors", "Concrete C30/37")
        ' The resource ID is set directly on the row, without going through the mapping form.
        F.UI(Sub() concrete.ResourceId = "2cad988e9e96f7509ea2a536")
        ClickCell(concrete, "Family")
        F.UI(Sub() F.Pane.tsbLCAProfile.PerformClick())
        Dim profile = F.UI(Function() Application.OpenForms.OfType(Of LCAProfile).Single())
        ' The page loads without blocking, so the test polls for up to 20 s while the text still
        ' reads "Loading...". If the deadline passes, the assert on the page text fails.
        Dim deadline = Now.AddSeconds(20)
        Do While F.UI(Function() profile.txtPage.Text) = "Loading..." AndAlso Now < deadline
            F.Settle()
        Loop
        Dim page = F.UI(Function() profile.txtPage.Text)
        Dim url = F.UI(Function() profile.llUrl.Text)
        ' The form is closed and the session ended before the asserts, so a failing assert leaves
        ' neither open.
        F.UI(Sub() profile.Close())
        Call New Seltator.Interface().ApiLogout()
        Assert.StartsWith(F.BaseUrl & "resources/2cad988e9e96f7509ea2a536", url)
        Assert.Contains("Concrete C30/37", page)
    End Sub

    <Fact>
    Public Sub RefreshDatabaseDownloadsTheLibraryInTheBackground()
        Dim dump = F.UI(Function() materialsPath)
        ' The shipped library bytes are kept so Finally can restore them exactly.
        Dim shipped = IO.File.ReadAllBytes(dump)
        Try
            ' An older local library: the service's differs from it.
            IO.File.WriteAllText(dump, "{}")
            F.UI(Sub() F.Pane.tsbDatabase.PerformClick())
            Dim deadline = Now.AddSeconds(30)
            ' The wait ends when the worker is idle and the button is enabled again, or after 30
            ' s.
            Do While (F.UI(Function() F.Pane.BackgroundWorker1.IsBusy) OrElse Not F.UI(Function() F.Pane.tsbDatabase.Enabled)) AndAlso Now < deadline
                F.Settle()
            Loop
            ' One more settle lets the completion's dialog be recorded before the dialogs are
            ' taken.
            F.Settle()
            Assert.Contains(F.TakeDialogs(), Function(d) d.StartsWith("DiaResources"))
            ' After the download, the file must equal the service's resources response exactly.
            Assert.Equal(New Net.WebClient().DownloadString(F.BaseUrl & "resources"), IO.File.ReadAllText(dump))
        Finally
            IO.File.WriteAllBytes(dump, shipped)
        End Try
    End Sub
End Class
