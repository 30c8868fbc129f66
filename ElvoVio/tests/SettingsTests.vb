Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports ElvoVio
Imports Syncfusion.WinForms.DataGrid

' The Settings, Model and Categories tabs, the pane's commands and the shutdown save.
<Collection("pane")>
Public Class SettingsTests
    ''' <summary>
    ''' Shared pane fixture. F.UI runs a delegate for the test and hands back its result, and F.Pane
    ''' is the pane under test, so state left behind by one test is seen by the next in the "pane"
    ''' collection.
    ''' </summary>
    Private ReadOnly F As PaneFixture
    ''' <summary>
    ''' Instance members of any visibility, so Raise and the root_grid_item lookup can reach
    ''' protected handlers such as OnKeyDown and private fields.
    ''' </summary>
    Private Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Sub New(fixture As PaneFixture)
        F = fixture
    End Sub

    ''' <summary>
    ''' Tests call Reload on this before asserting, so they check the values that were persisted
    ''' rather than ones only held in memory.
    ''' </summary>
    Private Shared ReadOnly Property Saved As ElvoVio.My.MySettings
        Get
            Return ElvoVio.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Picks the overload whose parameter types exactly match the arguments' runtime types, so
    ''' every argument must be non-null, and a name or signature that matches nothing leaves
    ''' GetMethod returning Nothing and the Invoke fails.
    ''' </summary>
    Private Shared Sub Raise(target As Object, method As String, ParamArray args As Object())
        target.GetType().GetMethod(method, Any, Nothing, args.Select(Function(a) a.GetType()).ToArray(), Nothing).Invoke(target, args)
    End Sub

    ''' <summary>Edits one option as the grid does on .NET: select its row, set the value, raise PropertyValueChanged
    ''' with the value before the edit (Mono's own grid entry reports the new value as the old one).</summary>
    Private Sub SetOption(name As String, value As Object)
        F.UI(Sub()
                 Dim grid = F.Pane.PropertyGridSettings
                 Dim root As GridItem = grid.SelectedGridItem
                 ' With no row selected, the grid's private root_grid_item field is read by
                 ' reflection as the starting point.
                 If root Is Nothing Then root = CType(GetType(PropertyGrid).GetField("root_grid_item", Any).GetValue(grid), GridItem)
                 ' Climbs to the top item so the search below covers every category of options,
                 ' not just the selected one's.
                 Do While root.Parent IsNot Nothing
                     root = root.Parent
                 Loop
                 ' Breadth-first walk. The list grows while it is scanned, so the loop goes by
                 ' index and stops once i reaches the current count. Integer.MaxValue only means
                 ' "no fixed limit".
                 Dim all As New List(Of GridItem) From {root}
                 For i = 0 To Integer.MaxValue
                     If i >= all.Count Then Exit For
                     all.AddRange(all(i).GridItems.Cast(Of GridItem))
                 Next
                 ' First throws when no property has that name, so a misspelt option fails the
                 ' test at once.
                 Dim item = all.First(Function(g) g.PropertyDescriptor IsNot Nothing AndAlso g.PropertyDescriptor.Name = name)
                 item.Select()
                 ' Read before SetValue, so the event carries the pre-edit value as its old value.
                 Dim before = item.Value
                 item.PropertyDescriptor.SetValue(grid.SelectedObject, value)
                 ' Raising the event is what makes the pane react to the edit. The tests rely on
                 ' this for the saved settings and the scope prompt.
                 Raise(grid, "OnPropertyValueChanged", New PropertyValueChangedEventArgs(item, before))
                 grid.Refresh()
             End Sub)
    End Sub

    ''' <summary>A left click on a cell of the record's row: the row becomes current, then the table reports the click.</summary>
    Private Sub ClickCell(grid As SfDataGrid, record As Object, column As String)
        F.UI(Sub()
                 Dim tc = grid.TableControl
                 ' The resolver's index is one above the row index that the cell indexer and cell
                 ' events take. A negative result means the record has no row in the table.
                 Dim row = DataGridIndexResolver.ResolveToRowIndex(tc, record) - 1
                 Assert.True(row >= 0, "row of " & record.ToString)
                 ' On failure, the message lists the column names that do exist.
                 Assert.True(tc.Columns.Contains(column), column & " in " & String.Join(",", tc.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name)))
                 Dim col = tc.Columns(column).Index
                 ' The cell becomes current before the click is reported, in the same order a real
                 ' click produces.
                 tc.CurrentCell = tc(col, row)
                 Dim r = tc.GetCellDisplayRectangle(col, row, False)
                 ' The click lands 5 pixels inside the cell's displayed rectangle, matching the
                 ' cell-relative point (5, 5) in the arguments.
                 Raise(tc, "OnCellMouseClick", New DataGridViewCellMouseEventArgs(col, row, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + 5, 0)))
             End Sub)
    End Sub

    ''' <summary>Picks an item of the drop-down list a click on a combo cell opened, then closes it.</summary>
    Private Function PickCombo(grid As SfDataGrid, text As String) As List(Of String)
        Return F.UI(Function()
                        ' Takes the first visible ComboBox child of the table control, which is
                        ' the editor the preceding cell click opened.
                        Dim combo = grid.TableControl.Controls.OfType(Of ComboBox).First(Function(c) c.Visible)
                        Dim items = combo.Items.Cast(Of Object).Select(Function(o) o.ToString).ToList()
                        ' IndexOf gives -1 for text the list doesn't offer, which leaves nothing
                        ' selected. The full item list is returned so callers can check what was
                        ' offered.
                        combo.SelectedIndex = items.IndexOf(text)
                        combo.DroppedDown = False
                        Return items
                    End Function)
    End Function

    ''' <summary>Checks or unchecks a tree node with the space key, as the user does.</summary>
    Private Sub ToggleNode(node As TreeNode)
        F.UI(Sub()
                 ' Space acts on the selected node, so the node is selected first.
                 node.TreeView.SelectedNode = node
                 Raise(node.TreeView, "OnKeyDown", New KeyEventArgs(Keys.Space))
             End Sub)
    End Sub

    Private Sub ShowTab(tab As TabPage, Optional subTab As TabPage = Nothing)
        F.UI(Sub()
                 F.Pane.TabControl.SelectedTab = tab
                 If subTab IsNot Nothing Then
                     ' Passing through TabOptions first means selecting any other sub-tab counts
                     ' as a change even when it was already current, so its selection handlers run
                     ' again.
                     F.Pane.TabControl1.SelectedTab = F.Pane.TabOptions
                     F.Pane.TabControl1.SelectedTab = subTab
                 End If
             End Sub)
    End Sub

    Private Function Category(name As String) As CategoryInfo
        ' Throws when the collected categories have no entry of that name.
        Return F.UI(Function() categories.Categories.First(Function(c) c.Name = name))
    End Function

    Private Function MaterialNames() As List(Of String)
        ' Leaving for Settings and coming back to Materials gives the pane a fresh switch to the
        ' Materials tab before the list is read. Distinct drops names that occur on several rows.
        ShowTab(F.Pane.TabSettings)
        ShowTab(F.Pane.TabMaterials)
        Return F.UI(Function() materials.Materials.Select(Function(m) m.Name).Distinct().ToList())
    End Function

    ''' <summary>Default options (Building scope, objects split) and freshly collected categories.</summary>
    Private Sub ResetOptions()
        ShowTab(F.Pane.TabSettings, F.Pane.TabOptions)
        ' Reloads the option grid from the settings before the two edits below.
        F.UI(Sub() F.Pane.PopulateSettings())
        SetOption("Composite", False)
        SetOption("Scope", Settings.ScopeFlags.Building)
        ' Re-collects categories under the reset options. TakeDialogs then discards any prompts,
        ' so later assertions see only their own dialogs.
        F.UI(Sub() F.Pane.tsbCategories.PerformClick())
        F.TakeDialogs()
    End Sub

    <Fact>
    Public Sub OptionsAreSavedAndScopeOrCompositeRecollectCategories()
        ResetOptions()
        SetOption("ShowTypes", False)
        ' Adding Plumbing to the scope must prompt about the model's scope. It is saved as
        ' scopePiping, while scopeMechanical stays off.
        SetOption("Scope", Settings.ScopeFlags.Building Or Settings.ScopeFlags.Plumbing)
        Assert.Contains(F.TakeDialogs(), Function(d) d.StartsWith("MessageBoxForm: Scope of model"))
        Saved.Reload()
        Assert.False(Saved.showtypes)
        Assert.True(Saved.scopeBuilding AndAlso Saved.scopePiping AndAlso Not Saved.scopeMechanical)
        Assert.True(Category("Pipes").Included)
        ' With Composite off, every re-collected category comes back both included and split.
        Assert.All(F.UI(Function() categories.Categories.ToList()), Sub(c) Assert.True(c.Included AndAlso c.Split))

        ' Turning Composite on must clear Split on every category.
        SetOption("Composite", True)
        Saved.Reload()
        Assert.True(Saved.compositeobjects)
        Assert.All(F.UI(Function() categories.Categories.ToList()), Sub(c) Assert.False(c.Split))
        ' ShowTypes and the scope are restored because the fixture, and its saved settings, are
        ' shared with the other tests.
        SetOption("ShowTypes", True)
        ResetOptions()
    End Sub

    <Fact>
    Public Sub DroppedParametersAreSavedAndBecomeMaterialsColumns()
        ShowTab(F.Pane.TabSettings, F.Pane.TabRevit)
        Dim lbRevit = F.Pane.lbRevit, lbAdd = F.Pane.lbAdditional
        Assert.Contains("Comments", F.UI(Function() lbRevit.Items.Cast(Of String).ToList()))
        For Each name In {"Comments", "Volume"}
            F.UI(Sub()
                     Dim data As New DataObject(DataFormats.StringFormat, name)
                     ' DragEnter offers Copy and DragDrop then reports Copy as the effect, the two
                     ' steps of a real drop.
                     Raise(lbAdd, "OnDragEnter", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None))
                     Raise(lbAdd, "OnDragDrop", New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
                 End Sub)
        Next
        Saved.Reload()
        ' The saved list keeps the order of the drops.
        Assert.Equal({"Comments", "Volume"}, Saved.revitfields.Cast(Of String).ToArray())
        ' A press below the last parameter of either list starts no drag.
        For Each list In {lbRevit, F.Pane.lbRevit2}
            F.UI(Sub()
                     Assert.NotEmpty(list.Items)
                     ' One pixel below the last item's rectangle, where no item lies, so the press
                     ' must not start a drag.
                     Dim below = list.GetItemRectangle(list.Items.Count - 1).Bottom + 1
                     Raise(list, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, below, 0))
                 End Sub)
        Next
        F.UI(Sub()
                 ' Double-clicking the selected parameter removes it, leaving only "Comments"
                 ' saved.
                 lbAdd.SelectedIndex = lbAdd.Items.IndexOf("Volume")
                 Raise(lbAdd, "OnDoubleClick", EventArgs.Empty)
             End Sub)
        Saved.Reload()
        Assert.Equal({"Comments"}, Saved.revitfields.Cast(Of String).ToArray())
        ' Set so that the Materials tab switch in MaterialNames collects again, and the saved
        ' parameter then shows up as a column.
        F.UI(Sub() scopeChanged = True)
        MaterialNames()
        Assert.Contains("Comments", F.UI(Function() F.Pane.SfDataGrid2.Columns.Select(Function(c) c.HeaderText).ToList()))
        F.UI(Sub()
                 ' Removes the remaining parameter, so later tests start with no additional
                 ' parameters.
                 lbAdd.SelectedIndex = 0
                 Raise(lbAdd, "OnDoubleClick", EventArgs.Empty)
             End Sub)
    End Sub

    <Fact>
    Public Sub GroupingEditsAreWrittenToSettingsIniAtShutdown()
        ' The settings.ini next to the add-in assembly. Its text is kept so the Finally block can
        ' restore it even when an assertion fails.
        Dim ini = Path.Combine(Path.GetDirectoryName(GetType(ucLCA).Assembly.Location), "settings.ini")
        Dim shipped = File.ReadAllText(ini)
        Try
            ShowTab(F.Pane.TabSettings, F.Pane.TabDefaults)
            Dim grid = F.Pane.SfDataGrid5
            Dim doors = F.UI(Function() iniCollection.First(Function(i) i.Name = "Doors"))
            ClickCell(grid, doors, "DefaultUnit")
            ' The unit editor for Doors offers exactly Volume, Area and Pieces. Picking Area
            ' changes the record at once.
            Assert.Equal({"Volume", "Area", "Pieces"}, PickCombo(grid, "Area"))
            Assert.Equal("Area", doors.DefaultUnit)
            ClickCell(grid, doors, "AvailableUnits")
            F.UI(Sub()
                     ' Typing into the editing control and ending the edit commits the text to the
                     ' record, and a message box about AvailableUnits follows.
                     grid.TableControl.EditingControl.Text = "count,area"
                     grid.TableControl.EndEdit()
                 End Sub)
            Assert.Equal("count,area", doors.AvailableUnits)
            Assert.Contains(F.TakeDialogs(), Function(d) d.StartsWith("MessageBoxForm: AvailableUnits"))

            ' Shutdown is what writes the grouping to the file.
            F.UI(Sub() RevitHost.Host.Shutdown(F.UIApp))
            Dim written = File.ReadAllText(ini)
            ' Worked example: Doors, picked as "Area", is written under its id section as
            ' DefaultUnit=area, so the unit is stored in lower case, and its group line comes
            ' last.
            Assert.Contains("[-2000023]" & Environment.NewLine & "Name=Doors" & Environment.NewLine & "DefaultUnit=area" & Environment.NewLine & "AvailableUnits=count,area" & Environment.NewLine & "group=building", written)
        Finally
            File.WriteAllText(ini, shipped)
            ' Reading the restored file back keeps the in-memory entries in step with it for the
            ' following tests.
            F.UI(Sub() F.Pane.ReadIniSettings())
        End Try
    End Sub

    <Fact>
    Public Sub LinksAndPhasesInTheModelTreeLimitTheTakeOff()
        ResetOptions()
        ShowTab(F.Pane.TabModel)
        Dim tree = F.Pane.TreeView1
        ' The linked model "Annex" is looked up by key under the tree's second root node.
        Dim link = F.UI(Function() tree.Nodes(1).Nodes("Annex"))
        Dim phases = F.UI(Function() tree.Nodes("Phases").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList())
        Assert.Equal({"Consider all", "Existing", "New Construction"}, phases)
        ' Before the link is checked, its material "Concrete C25/30" is absent from the take-off.
        Assert.DoesNotContain("Concrete C25/30", MaterialNames())

        ShowTab(F.Pane.TabModel)
        link = F.UI(Function() tree.Nodes(1).Nodes("Annex"))
        ' Checking the link adds its document to selectedLinkedDocuments and brings its materials
        ' into the list.
        ToggleNode(link)
        Assert.Equal({"Annex"}, F.UI(Function() selectedLinkedDocuments.Select(Function(d) d.Title).ToArray()))
        Assert.Contains("Concrete C25/30", MaterialNames())

        ShowTab(F.Pane.TabModel)
        ' Limiting to the Existing phase keeps "Concrete C30/37" but drops "Gypsum board" and the
        ' linked model's concrete.
        ToggleNode(F.UI(Function() tree.Nodes("Phases").Nodes("Existing")))
        Dim existing = MaterialNames()
        Assert.Contains("Concrete C30/37", existing)
        Assert.DoesNotContain("Gypsum board", existing)
        Assert.DoesNotContain("Concrete C25/30", existing)

        F.UI(Sub()
                 ' Clears the link and phase choices and flags a re-collection, so other tests see
                 ' the whole host model again.
                 selectedLinkedDocuments.Clear()
                 selectedPhase = Nothing
                 scopeChanged = True
             End Sub)
    End Sub

    ''' <summary>How often the grid's table repaints while the action runs on the UI thread.</summary>
    Private Function Repaints(grid As SfDataGrid, action As Action) As Integer
        Dim count = 0
        ' The handler updates the captured local, and it is removed on the UI thread after the
        ' action, so only repaints caused by the action are counted.
        Dim counter As InvalidateEventHandler = Sub(s, e) count += 1
        F.UI(Sub()
                 AddHandler grid.TableControl.Invalidated, counter
                 action()
                 RemoveHandler grid.TableControl.Invalidated, counter
             End Sub)
        Return count
    End Function

    <Fact>
    Public Sub RefreshCollectsCategoriesAndEditsReachTheirFamilies()
        ResetOptions()
        ShowTab(F.Pane.TabCategories)
        F.UI(Sub() F.Pane.tsbCategories.PerformClick())
        Dim walls = Category("Walls")
        ' The fixture model yields four walls, two of them of the "Exterior - Brick on Concrete"
        ' family.
        Assert.Equal(4, walls.Count)
        Assert.Equal(2, walls.Families.First(Function(f) f.Name = "Exterior - Brick on Concrete").Count)
        Dim grid = F.Pane.SfDataGrid1
        ' Excluding a category excludes each of its families too. Split and Unit edits below
        ' spread to the families the same way.
        ClickCell(grid, walls, "Included")
        Assert.False(walls.Included)
        Assert.All(walls.Families, Sub(f) Assert.False(f.Included))
        ClickCell(grid, walls, "Split")
        Assert.All(walls.Families, Sub(f) Assert.Equal(walls.Split, f.Split))
        ClickCell(grid, walls, "Unit")
        PickCombo(grid, "Area")
        Assert.All(walls.Families, Sub(f) Assert.Equal("Area", f.Unit))
        ' A unit set in code repaints the bound grid.
        Assert.NotEqual(0, Repaints(grid, Sub() walls.Unit = "Volume"))

        ' A family of an excluded category can't be included; once the category is, it can.
        F.UI(Sub() grid.ExpandDetailsViewAt(categories.Categories.IndexOf(walls)))
        ' Fetched again on each use. Single throws unless exactly one details grid is open.
        Dim child = Function() F.UI(Function() grid.TableControl.Controls.OfType(Of DetailsViewDataGrid).Single())
        Dim family = walls.Families(0)
        ' While Walls is excluded, clicking the family's Included cell leaves it excluded.
        ClickCell(child(), family, "Included")
        Assert.False(family.Included)
        ClickCell(grid, walls, "Included")
        ' Re-including Walls included its families, so this click switches only the first one off
        ' while the second stays on.
        ClickCell(child(), family, "Included")
        Assert.False(family.Included)
        Assert.True(walls.Families(1).Included)
        ' So does a family's unit, in the family rows.
        Assert.NotEqual(0, Repaints(child(), Sub() family.Unit = "Volume"))
        ResetOptions()
    End Sub

    <Fact>
    Public Sub CommandsShowAndHideThePane()
        Dim pane = F.UI(Function() F.UIApp.GetDockablePane(dpid))
        F.UI(Sub() RevitHost.Host.Run(F.UIApp, "ElvoVio.HideDockableWindows"))
        ' Hide must close both the dockable pane and the plug-in's own visibility flag. Show must
        ' turn both back on.
        Assert.False(pane.IsShown() OrElse PluginVisible)
        F.UI(Sub() RevitHost.Host.Run(F.UIApp, "ElvoVio.ShowDockableWindow"))
        Assert.True(pane.IsShown() AndAlso PluginVisible)
    End Sub

    <Fact>
    Public Sub ScopeFlagsIncludeCategoriesByTheirIniGroup()
        ResetOptions()
        ' Worked cases: Plumbing alone excludes Walls and includes Pipes, while Building with
        ' ExternalAreas includes Walls and leaves Pipes excluded.
        For Each scope In {Settings.ScopeFlags.Plumbing, Settings.ScopeFlags.Building Or Settings.ScopeFlags.ExternalAreas}
            SetOption("Scope", scope)
            F.UI(Sub() F.Pane.tsbCategories.PerformClick())
            Dim piping = scope.HasFlag(Settings.ScopeFlags.Plumbing)
            Assert.Equal(Not piping, Category("Walls").Included)
            Assert.Equal(piping, F.UI(Function() categories.Categories.Any(Function(c) c.Name = "Pipes" AndAlso c.Included)))
            ' Reloading the option grid must give back the same flags that were set, so the scope
            ' survives a round trip through the settings.
            Assert.Equal(scope, F.UI(Function()
                                         F.Pane.PopulateSettings()
                                         Return SettingsInfo.Scope
                                     End Function))
        Next
        ResetOptions()
    End Sub

    <Fact>
    Public Sub IniSaveAndReadKeepEveryCategoryEntry()
        Dim ini = Path.Combine(Path.GetDirectoryName(GetType(ucLCA).Assembly.Location), "settings.ini")
        Dim shipped = File.ReadAllText(ini)
        Try
            F.UI(Sub() F.Pane.ReadIniSettings())
            ' Each entry is flattened to one pipe-joined string, so the comparison covers id,
            ' name, units and group in order.
            Dim before = F.UI(Function() iniCollection.Select(Function(i) $"{i.Id}|{i.Name}|{i.DefaultUnit}|{i.AvailableUnits}|{i.Group}").ToList())
            Assert.Contains("-2000023|Doors|Pieces|count,area,volume|building", before)
            ' Saving and then reading again must give back the same entries in the same order.
            F.UI(Sub() F.Pane.SaveIni())
            F.UI(Sub() F.Pane.ReadIniSettings())
            Assert.Equal(before, F.UI(Function() iniCollection.Select(Function(i) $"{i.Id}|{i.Name}|{i.DefaultUnit}|{i.AvailableUnits}|{i.Group}").ToList()))
            ' The lowercase key still finds the value, and no Included key is stored for the
            ' section.
            Assert.Equal("count,area,volume", F.UI(Function() ModPublic.ini.GetKeyValue("-2000023", "availableunits")))
            Assert.Null(F.UI(Function() ModPublic.ini.GetKeyValue("-2000023", "Included")))
        Finally
            File.WriteAllText(ini, shipped)
            F.UI(Sub() F.Pane.ReadIniSettings())
        End Try
    End Sub
End Class
