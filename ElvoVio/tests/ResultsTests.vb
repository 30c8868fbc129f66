' Tests of the pane's Login, Results, Graphics, Benchmark and LCA in Cloud, through the pane as the host
' example joins it, the stand-in model and the LCA service replacement.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports ElvoVio

<Collection("pane")>
Public Class ResultsTests
    ''' <summary>
    ''' The fixture is shared by every class in the "pane" collection, so the pane, the service and
    ''' globals such as results or selectedCountry carry over from one test to the next; tests
    ''' therefore reset or restore what they change.
    ''' </summary>
    Private ReadOnly F As PaneFixture
    Private ReadOnly View As Autodesk.Revit.DB.View

    Public Sub New(fixture As PaneFixture)
        F = fixture
        ' xUnit builds a new instance per test, so the active view is read once at the start of
        ' each test. The override and temporary-mode checks below read it from the test thread.
        View = F.UIApp.ActiveUIDocument.Document.ActiveView
    End Sub

    ''' <summary>Edits a property in one of the pane's property grids as the user would, raising PropertyValueChanged.</summary>
    Private Sub Edit(grid As PropertyGrid, name As String, value As Object)
        ' The whole edit runs on the UI thread. grid.SelectedGridItem must not be Nothing, because
        ' the search starts from it.
        F.UI(Sub()
                 Dim root = grid.SelectedGridItem
                 ' Walk up to the root item so the search covers the whole grid, not only the
                 ' branch that happens to be selected.
                 Do While root.Parent IsNot Nothing
                     root = root.Parent
                 Loop
                 ' Only the root's children and their direct children are searched, so a property
                 ' nested deeper is not found. First throws if no descriptor has the name.
                 Dim item = root.GridItems.Cast(Of GridItem).SelectMany(Function(i) {i}.Concat(i.GridItems.Cast(Of GridItem))).
                     First(Function(i) i.PropertyDescriptor IsNot Nothing AndAlso i.PropertyDescriptor.Name = name)
                 ' The old value is read before SetValue, so the event args carry the value the
                 ' handlers would see on a real user edit.
                 Dim old = item.Value
                 item.PropertyDescriptor.SetValue(grid.SelectedObject, value)
                 ' OnPropertyValueChanged is protected, so it is called by reflection. Writing
                 ' through the descriptor raises no PropertyValueChanged, and without this call
                 ' the pane's handlers (saving, recalculating) would not run.
                 GetType(PropertyGrid).GetMethod("OnPropertyValueChanged", BindingFlags.Instance Or BindingFlags.NonPublic).
                     Invoke(grid, {New PropertyValueChangedEventArgs(item, old)})
             End Sub)
    End Sub

    Private Sub LogIn()
        F.UI(Sub() F.Pane.TabControl.SelectedTab = F.Pane.TabLogin)
        Edit(F.Pane.PropertyGridLogin, "UserName", PaneFixture.UserName)
        Edit(F.Pane.PropertyGridLogin, "Password", PaneFixture.Password)
        ' With the shared fixture an earlier test may already be logged in. The button is clicked
        ' only while it reads "Login", because clicking it at "Logout" would log out.
        If F.UI(Function() F.Pane.tsbLogin.Text) = "Login" Then F.UI(Sub() F.Pane.tsbLogin.PerformClick())
        Assert.Equal("Logout", F.UI(Function() F.Pane.tsbLogin.Text))
    End Sub

    ''' <summary>Logs in and runs the round trip through the Results tab's Refresh; returns the result rows.</summary>
    Private Function RoundTrip() As List(Of ResultInfo)
        LogIn()
        F.UI(Sub() F.Pane.TabControl.SelectedTab = F.Pane.TabResults)
        ' The global results collection is replaced before the click, so the poll below sees only
        ' rows from this refresh and not rows left by an earlier test.
        F.UI(Sub()
                 results = New ResultCollection
                 F.Pane.tsbResults.PerformClick()
             End Sub)
        ' Up to 100 polls, each a Settle of five DoEvents passes with 20 ms sleeps, so at least
        ' about 10 s. If no rows arrive, an empty list is returned and the caller's asserts
        ' decide.
        For i = 1 To 100
            If F.UI(Function() results.Results.Count) > 0 Then Exit For
            F.Settle()
        Next
        ' ToList on the UI thread hands back a snapshot, so later changes to results.Results do
        ' not alter what the caller compares.
        Return F.UI(Function() results.Results.ToList())
    End Function

    <Fact>
    Public Sub LoginAcceptsTheRightPasswordRefusesAWrongOneAndLogsOut()
        LogIn()
        Assert.Equal(PaneFixture.UserName, F.UI(Function() F.Pane.tslLogged.Text))
        ' The saved password is not the plain text, and the pane's next load reads it back.
        Dim saved = ElvoVio.My.MySettings.Default
        ' Reload rereads user.config, which the fixture placed under its temporary data folder, so
        ' the check sees what was written to disk, not a cached value.
        saved.Reload()
        Assert.NotEqual(PaneFixture.Password, saved.password)
        ' PopulateLogin reads the stored value back. Getting the plain password again shows the
        ' stored form can be turned back into it.
        F.UI(Sub() F.Pane.PopulateLogin())
        Assert.Equal(PaneFixture.Password, F.UI(Function() LoginInfo.Password))
        ' The key setting is filled while logged in, and the logout click below must empty it.
        Assert.False(String.IsNullOrEmpty(Seltator.Properties.Settings.Default.key))
        F.UI(Sub() F.Pane.tsbLogin.PerformClick())
        Assert.Equal("Login", F.UI(Function() F.Pane.tsbLogin.Text))
        Assert.True(String.IsNullOrEmpty(Seltator.Properties.Settings.Default.key))

        ' Earlier dialogs are dropped, so the next TakeDialogs holds only what the wrong password
        ' caused.
        F.TakeDialogs()
        Edit(F.Pane.PropertyGridLogin, "Password", "wrong")
        F.UI(Sub() F.Pane.tsbLogin.PerformClick())
        Assert.Equal("Login", F.UI(Function() F.Pane.tsbLogin.Text))
        ' CloseModals writes "type: caption: " and then the control texts that are neither empty
        ' nor "OK". So this asserts exactly one message box captioned Login with no other text.
        Assert.Equal({"MessageBoxForm: Login: "}, F.TakeDialogs())
        Assert.Equal("", F.UI(Function() F.Pane.tslLogged.Text))
    End Sub

    <Fact>
    Public Sub ALoginEditSavesWithoutBlankingTheSettingsItOnlyRead()
        Dim saved = ElvoVio.My.MySettings.Default
        saved.Reload()
        ' The stored file keeps no line break after the default "Metric", so units is compared trimmed.
        Dim read = Function() {saved.country, saved.buildingtype, saved.units.Trim()}
        Dim before = read()
        ' Every value must be non-empty first; otherwise blanking could not be told apart from a
        ' value that was already empty.
        Assert.DoesNotContain("", before)
        F.UI(Sub() F.Pane.TabControl.SelectedTab = F.Pane.TabLogin)
        Edit(F.Pane.PropertyGridLogin, "UserName", PaneFixture.UserName)
        ' The UserName edit makes the pane save its settings. After a reload the three values it
        ' only read must be unchanged.
        saved.Reload()
        Assert.Equal(before, read())
    End Sub

    <Fact>
    Public Sub ResultsComeFromTheServiceInTonsThenFromTheCacheAndDiaResultsWhenNoAnswer()
        Dim rows = RoundTrip()
        Assert.All(rows, Sub(r)
                             Assert.InRange(r.AbsoluteShareQuintile, 1, 5)
                             Assert.InRange(r.IntensityQuintile, 1, 5)
                         End Sub)
        ' The percent shares are rounded per row, so their sum is only required to fall between 99
        ' and 101.
        Assert.InRange(rows.Sum(Function(r) r.PercentOfTotal), 99.0, 101.0)
        ' Same, not Equal: the grid is bound to the very collection the round trip filled, not to
        ' a copy.
        Assert.Same(results.Results, F.UI(Function() F.Pane.SfDataGrid3.DataSource))
        ' Rows in t CO2e: the service's kg rounded to 0.1 t, its unmapped rows left out, their sum as the total.
        Dim answer = New Seltator.ExcelImport().GetCalculationResults(Seltator.Http.GetResultsHttpTask("", "LCA.xlsx", "2021", "v3.0.0"))
        ' Rows with a blank IdData or the label "none" are the ones the pane drops. At least one
        ' must exist, or the filter would go untested.
        Dim kept = answer.Where(Function(r) r.IdData.Trim() <> "" AndAlso r.DataLabel <> "none").ToList()
        Assert.True(kept.Count < answer.Count, "the sample has rows the service cannot map")
        ' Both sides are sorted, so row order does not matter. For example 12345 kg becomes
        ' Math.Round(12.345, 1) = 12.3 t.
        Assert.Equal(kept.Select(Function(r) Math.Round(r.ResultAbsolute / 1000, 1)).OrderBy(Function(v) v), rows.Select(Function(r) r.ResultAbsolute).OrderBy(Function(v) v))
        Dim total = F.UI(Function() ModPublic.total)
        ' Compared to 6 decimal places, so floating sums that differ only in the last bits still
        ' pass.
        Assert.Equal(rows.Sum(Function(r) r.ResultAbsolute), total, 6)
        ' total is in tons, and grossArea / 1000 turns m² into the divisor for kg per m². For
        ' example 123.4 t over 1000 m² gives "123.4 kg CO₂e/m²" and "123 ton CO₂e".
        Assert.Equal(Math.Round(total / (grossArea / 1000), 2).ToString() & " kg CO₂e/m²" & vbNewLine & Math.Round(total, 0).ToString() & " ton CO₂e",
                     F.UI(Function() F.Pane.tslTotal.Text))
        Assert.Empty(F.TakeDialogs())

        ' With the service gone, a second round trip over the same model is answered from the cache.
        Dim url = Seltator.Properties.Settings.Default.ServiceUrl
        Try
            ' The service URL now points away from the replacement service, so a second round trip
            ' can only be answered from the cache. The Finally block restores it, because later
            ' tests in the collection need the service.
            Seltator.Properties.Settings.Default.ServiceUrl = "http://127.0.0.1:9/"
            Dim cached = RoundTrip()
            Assert.Equal(rows.Select(Function(r) r.ResultAbsolute).OrderBy(Function(v) v), cached.Select(Function(r) r.ResultAbsolute).OrderBy(Function(v) v))
            Assert.Empty(F.TakeDialogs())
            ' Bypassing the cache, the top bar's Refresh asks the service, which does not answer.
            F.UI(Sub()
                     ' bypassCache forces the top bar's Refresh to ask the service. That request
                     ' fails, so a DiaResults dialog is expected and the grid is left unbound.
                     bypassCache = True
                     F.Pane.tsbRefresh.PerformClick()
                 End Sub)
            Assert.Contains(F.TakeDialogs(), Function(d) d.StartsWith("DiaResults"))
            Assert.Null(F.UI(Function() F.Pane.SfDataGrid3.DataSource))
        Finally
            Seltator.Properties.Settings.Default.ServiceUrl = url
        End Try
        ' Set up again, as on the pane's next load, the grid keeps one sort and one grouping.
        F.UI(Sub() F.Pane.PopulateResults())
        Assert.Equal({"ResultAbsolute"}, F.UI(Function() F.Pane.SfDataGrid3.SortColumnDescriptions.Select(Function(d) d.ColumnName).ToArray()))
        Assert.Equal({"Category"}, F.UI(Function() F.Pane.SfDataGrid3.GroupColumnDescriptions.Select(Function(d) d.ColumnName).ToArray()))
    End Sub

    <Fact>
    Public Sub FindMatchingRowsSelectsTheRevitSelectionAndIsolateShowsOnlyItsElements()
        RoundTrip()
        ' Not a wall (the take-off names wall groups by type mark, the pick by function) and a row whose
        ' result has its own family (Roundtrip takes it from the first material with the result's id).
        Dim row = F.UI(Function() materials.Materials.First(Function(m) m.Elements.Count > 0 AndAlso m.Elements(0).GetType().Name = m.Class AndAlso m.Class <> "Wall" AndAlso
            results.Results.Any(Function(r) r.Class = m.Class AndAlso r.Material = m.Name AndAlso r.Family = m.Family AndAlso r.Category = m.Category)))
        Dim ids = row.Elements.Select(Function(e) e.Id).ToList()
        F.UI(Sub()
                 ' Setting the Revit selection before Find gives the grid its input: Find selects
                 ' the result rows of the selected elements.
                 F.UIApp.ActiveUIDocument.Selection.SetElementIds(ids)
                 F.Pane.tsbResultsFind.PerformClick()
             End Sub)
        Dim picked = F.UI(Function() F.Pane.SfDataGrid3.SelectedItems.Cast(Of ResultInfo).ToList())
        Assert.Contains(picked, Function(r) r.Class = row.Class AndAlso r.Material = row.Name)
        ' The user clicks the found row, which selects its materials' elements for isolation.
        Dim tc = F.Pane.SfDataGrid3.TableControl
        ' The resolver gives the grid row index of the found result. One less than that index is
        ' used with TableControl.Rows.
        Dim at = F.UI(Function() Syncfusion.WinForms.DataGrid.DataGridIndexResolver.ResolveToRowIndex(tc, picked.First(Function(r) r.Material = row.Name)) - 1)
        F.UI(Sub() tc.ClearSelection())
        F.UI(Sub() tc.Rows(at).Selected = True)
        F.UI(Sub() F.Pane.tsbIsolate.PerformClick())
        Assert.True(View.IsInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate))
        Assert.True(View.IsElementVisibleInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate, ids(0)))
        F.UI(Sub() F.Pane.tsbIsolate.PerformClick())
        Assert.False(View.IsInTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate))
    End Sub

    <Fact>
    Public Sub ImpactAndIntensityColourTheViewByQuintileAndUntickingClears()
        Dim rows = RoundTrip()
        ' A result whose material is no longer in the take-off colours nothing; the others still do.
        F.UI(Sub() results.Results.Insert(0, New ResultInfo(1, "Removed material", rows(0).Category, rows(0).Family, rows(0).Type, rows(0).Class, 1.0, 1.0, 100, 1, 1, "", "1", "x", False, "", " ", 0)))
        ' An anonymous type pairs each toggle with the quintile it colours by. The lambdas are
        ' cast to Func(Of ResultInfo, Double) so both items share one property type.
        For Each pass In {New With {.Button = F.Pane.tsbImpact, .Q = CType(Function(r As ResultInfo) r.AbsoluteShareQuintile, Func(Of ResultInfo, Double))},
                          New With {.Button = F.Pane.tsbIntensity, .Q = CType(Function(r As ResultInfo) r.IntensityQuintile, Func(Of ResultInfo, Double))}}
            F.UI(Sub() pass.Button.PerformClick())
            Assert.Empty(F.TakeDialogs())
            ' Each result colours the elements of the first material of its class and name; the last one to reach an element decides.
            Dim expected As New Dictionary(Of Integer, (Byte, Byte, Byte))
            For Each r In rows
                For Each e In materials.Materials.First(Function(x) x.Class = r.Class AndAlso x.Name = r.Material).Elements
                    ' The dictionary is overwritten when a later row reaches the same element,
                    ' which models the rule that the last result wins.
                    expected(e.Id.IntegerValue) = Palette(CInt(pass.Q(r)))
                Next
            Next
            For Each kv In expected
                Dim c = View.GetElementOverrides(New ElementId(kv.Key)).ProjectionFillColor
                Assert.Equal(kv.Value, (c.Red, c.Green, c.Blue))
            Next
            ' The second click unticks the toggle. The override of the first row's material's
            ' first element must then have no projection fill colour.
            F.UI(Sub() pass.Button.PerformClick())
            Dim any = materials.Materials.First(Function(x) x.Name = rows(0).Material).Elements(0).Id
            Assert.Null(View.GetElementOverrides(any).ProjectionFillColor)
        Next
    End Sub

    ''' <summary>
    ''' Quintiles 1 to 5 map to the pane's palette triples. Any other value, including 0 and 6, maps
    ''' to the fallback triple.
    ''' </summary>
    Private Shared Function Palette(q As Integer) As (Byte, Byte, Byte)
        Select Case q
            Case 1 : Return (217, 61, 0)
            Case 2 : Return (254, 176, 5)
            Case 3 : Return (213, 247, 7)
            Case 4 : Return (118, 205, 2)
            Case 5 : Return (51, 168, 0)
        End Select
        Return (128, 128, 128)
    End Function

    <Fact>
    Public Sub GraphicsChartsTheResultsRankedByTons()
        Dim rows = RoundTrip()
        ' The chart stand-in keeps its series, points and colours internal, as the control draws them.
        Dim series = F.UI(Function() CType(Internal(F.Pane.Graphics.Series, "Items"), List(Of Syncfusion.Windows.Forms.Chart.ChartSeries)).ToList())
        Assert.Single(series)
        Dim points = CType(Internal(series(0).Points, "Items"), List(Of KeyValuePair(Of String, Double)))
        ' Only positive results are charted, ranked by tons from highest to lowest. Point values
        ' must follow that order exactly.
        Dim ranked = rows.Where(Function(r) r.ResultAbsolute > 0).OrderByDescending(Function(r) r.ResultAbsolute).ToList()
        Assert.Equal(ranked.Select(Function(r) r.ResultAbsolute), points.Select(Function(p) p.Value))
        ' The first point's label is its rank, a dot, and the material name.
        Assert.Equal("1." & ranked(0).Material, points(0).Key)
        Dim top = CType(Internal(series(0).Styles(0).Interior, "BackColor"), System.Drawing.Color)
        ' The top bar's interior colour comes from its row's AbsoluteShareQuintile, through the
        ' same palette as the view overrides.
        Assert.Equal(Palette(CInt(ranked(0).AbsoluteShareQuintile)), (top.R, top.G, top.B))
        ' The chart of ranks alone holds one series too.
        F.UI(Sub() F.Pane.PopulateChart2())
        Dim ranks = Assert.Single(F.UI(Function() CType(Internal(F.Pane.Graphics.Series, "Items"), List(Of Syncfusion.Windows.Forms.Chart.ChartSeries)).ToList()))
        ' The rank chart labels its points with two-digit ranks: "01", "02".
        Assert.Equal({"01", "02"}, CType(Internal(ranks.Points, "Items"), List(Of KeyValuePair(Of String, Double))).Take(2).Select(Function(p) p.Key))
        ' The results chart is drawn again so later tests in the collection find it, not the rank
        ' chart.
        F.UI(Sub() F.Pane.PopulateChart())
    End Sub

    ''' <summary>
    ''' A field is tried first, then a property, public or not. If neither exists, GetProperty
    ''' returns Nothing and the call throws.
    ''' </summary>
    Private Shared Function Internal(target As Object, name As String) As Object
        Const flags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim t = target.GetType()
        Dim field = t.GetField(name, flags)
        Return If(field IsNot Nothing, field.GetValue(target), t.GetProperty(name, flags).GetValue(target))
    End Function

    <Fact>
    Public Sub TopBarShowsTheTotalAndTheBenchmarkTabGradesIt()
        ' The saved country and building type grade the round trip of a plain load.
        F.UI(Sub()
                 ' Clearing the selected country and building type makes PopulateProject fill them
                 ' from the saved settings, as a fresh load does.
                 selectedCountry = Nothing
                 selectedBuildingType = Nothing
                 F.Pane.PopulateProject()
             End Sub)
        RoundTrip()
        Assert.Matches("^[A-G]$", F.UI(Function() New BenchmarkManager().CalculateBenchmark(Benchmarks, False)))
        Dim total = F.UI(Function() ModPublic.total)
        F.UI(Sub() F.Pane.TabControl.SelectedTab = F.Pane.TabProject)
        Edit(F.Pane.PropertyGridProject, "Country", "Finland")
        Edit(F.Pane.PropertyGridProject, "BuildingType", "Office buildings")
        ' GrossArea 2000 makes the divisor 2. For example a total of 300 t shows as "150 kg
        ' CO₂e/m²".
        Edit(F.Pane.PropertyGridProject, "GrossArea", 2000.0)
        Assert.Equal(Math.Round(total / 2, 2).ToString() & " kg CO₂e/m²" & vbNewLine & Math.Round(total, 0).ToString() & " ton CO₂e",
                     F.UI(Function() F.Pane.tslTotal.Text))
        Dim letter = F.UI(Function() New BenchmarkManager().CalculateBenchmark(Benchmarks, False))
        Assert.Matches("^[A-G]$", letter)
        ' With Finland and office buildings chosen, the matched benchmark must be the Nordics
        ' office one.
        Assert.Equal("CH Q1 2020 Nordics - office", F.UI(Function() ProjectInfo.BenchmarkName))
        Assert.Empty(F.TakeDialogs())
    End Sub

    <Fact>
    Public Sub LcaInCloudUploadsToTheWebFromTheToolbarAndAsTheRibbonCommand()
        LogIn()
        F.UI(Sub() F.Pane.TabControl.SelectedTab = F.Pane.TabMaterials)
        ' A row whose element has a parameter named as one of its material's, with another value.
        Dim row = F.UI(Function() materials.Materials.First(Function(m) m.Parameters2.Count > 0))
        Dim key = row.Parameters2.Keys.First()
        F.UI(Sub() row.Parameters(key) = "not " & row.Parameters2(key))
        ' Both uploads, from the toolbar and from the ribbon command, go through the relay, which
        ' records each page the service returns.
        Dim pages = Record(Sub()
                               F.UI(Sub() F.Pane.tsbCloud.PerformClick())
                               F.UI(Sub() RevitHost.Host.Run(F.UIApp, "ElvoVio.ShowCloud"))
                           End Sub)
        ' The altered parameter is removed again so later tests see the material as loaded.
        F.UI(Sub() row.Parameters.Remove(key))
        Assert.Equal(2, pages.Count)
        Dim name = F.UI(Function() materials.Materials.First().Name)
        Using wc As New WebClient()
            For Each page In pages
                ' The name is HTML-encoded because the page returned is HTML, so characters such
                ' as & appear as entities.
                Assert.Contains(WebUtility.HtmlEncode(name), wc.DownloadString(page))
            Next
        End Using
        Assert.Empty(F.TakeDialogs())
    End Sub

    <Fact>
    Public Sub BenchmarkWorkbookRowsAreReadByColumnWithSpreadsheetDates()
        ' The seventeen headers name the columns the reader looks up, so it reads by header rather
        ' than by position.
        Dim heads = {"benchmarkId", "areas", "buildingTypes", "indicatorIds", "appliedDenominator", "benchmarkName", "benchmarkDate", "benchmarkType", "indexMin",
                     "indexA", "indexB", "indexC", "indexD", "indexE", "indexF", "indexG", "benchmarkSourceInformation"}
        Dim file = Path.Combine(F.Root, "benchmarks.xlsx")
        Using book As New NPOI.XSSF.UserModel.XSSFWorkbook(), stream = IO.File.Create(file)
            Dim sheet = book.CreateSheet()
            ' Nothing leaves the cell out of the row, as a spreadsheet does with an empty cell.
            Dim put = Sub(r As Integer, values As Object())
                          ' Only Date and String values get a cell. A Nothing value leaves its
                          ' cell absent, so the row has a gap as a saved spreadsheet would.
                          Dim row = sheet.CreateRow(r)
                          For c = 0 To values.Length - 1
                              If TypeOf values(c) Is Date Then row.CreateCell(c).SetCellValue(CDate(values(c)))
                              If TypeOf values(c) Is String Then row.CreateCell(c).SetCellValue(CStr(values(c)))
                          Next
                      End Sub
            put(0, heads)
            ' Row 1 has a real date cell and no indicatorIds cell. Row 2's date text cannot be
            ' read. Row 3 holds its date as text.
            put(1, {"b1", "FI", "office", Nothing, "GFA", "Spreadsheet date", #2021-03-01#, "rating", "0", "100", "200", "300", "400", "500", "600", "700", "CH"})
            put(2, {"b2", "FI", "office", "GWP", "GFA", "Unreadable date", "next spring", "rating", "0", "100", "200", "300", "400", "500", "600", "700", "CH"})
            put(3, {"b3", "SE", "office", "GWP", "GFA", "Text date", "2020-01-01", "rating", "0", "110", "210", "310", "410", "510", "610", "710", "CH"})
            book.Write(stream)
        End Using
        ' The shipped workbook path is kept, so the Finally block can reload the shipped
        ' benchmarks for the other tests.
        Dim shipped = F.UI(Function() benchmarksPath)
        Try
            F.UI(Sub()
                     benchmarksPath = file
                     Call New BenchmarkExcell().CollectBenchmarksFromExcel()
                 End Sub)
            ' The unreadable row is left out; the empty cell leaves the columns after it in place.
            Dim read = F.UI(Function() Benchmarks.ToList())
            ' Row 2 is left out, and rows 1 and 3 keep their order.
            Assert.Equal({"Spreadsheet date", "Text date"}, F.UI(Function() colBenchmarks.Cast(Of String).ToArray()))
            Assert.Equal({#2021-03-01#, #2020-01-01#}, read.Select(Function(b) b.BenchmarkDate))
            ' "|GFA|100|CH" shows that row 1's missing indicator reads as empty while
            ' AppliedDenominator, index A and the source stay in their own columns.
            Assert.Equal({"|GFA|100|CH", "GWP|GFA|110|CH"}, read.Select(Function(b) String.Join("|", b.IndicatorIDs, b.AppliedDenominator, b.Index("A"), b.BenchmarkSourceInformation)))
        Finally
            F.UI(Sub()
                     benchmarksPath = shipped
                     Call New BenchmarkExcell().CollectBenchmarksFromExcel()
                 End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub BenchmarkGradesAtTheIndexBoundariesFromTheBestMatchingLatestBenchmark()
        ' Each benchmark built here is a rating with bounds A=100 up to F=600 in steps of 100.
        Dim bench = Function(name As String, areas As String, types As String, day As Date) New Benchmark With {
            .BenchmarkName = name, .Areas = areas, .BuildingTypes = types, .BenchmarkDate = day, .BenchmarkType = "rating",
            .Index = New Dictionary(Of String, String) From {{"A", "100"}, {"B", "200"}, {"C", "300"}, {"D", "400"}, {"E", "500"}, {"F", "600"}}}
        ' Two benchmarks match FI and office, dated 2019 and 2020. The third matches the country
        ' only.
        Dim list = New List(Of Benchmark) From {
            bench("country only", "FI,SE", "residential", #2021-01-01#),
            bench("both, older", "FI,SE", "office", #2019-01-01#),
            bench("both, newer", "FI,SE", "office", #2020-01-01#)}
        ' The four globals are saved as a tuple, so the Finally block restores them for the other
        ' tests.
        Dim saved = F.UI(Function() (grossArea, total, selectedCountry, selectedBuildingType))
        Try
            Dim grades = F.UI(Function()
                                  selectedCountry = "FI" : selectedBuildingType = "office" : grossArea = 1000
                                  Dim out As New List(Of String)
                                  ' With grossArea 1000 the expected letters follow each total
                                  ' against the bounds. 99.9 is below 100, giving A. 100 gives B,
                                  ' so a value on a bound takes the next grade. 399.9 gives D, 600
                                  ' and 5000 give G, and 0 gives NA.
                                  For Each t In {99.9, 100, 199.9, 200, 399.9, 599.9, 600, 5000, 0}
                                      total = t
                                      ' selectedBenchmark is cleared before each grading, so every
                                      ' call chooses its benchmark afresh.
                                      selectedBenchmark = Nothing
                                      out.Add(New BenchmarkManager().CalculateBenchmark(list, False))
                                  Next
                                  ' The last grading's choice must be "both, newer": of the
                                  ' benchmarks matching country and type, the latest date wins.
                                  out.Add(selectedBenchmark.BenchmarkName)
                                  selectedBenchmark = Nothing
                                  selectedCountry = "US" : total = 150
                                  ' With country US, the only benchmark offered has other areas,
                                  ' so the grade is NC.
                                  out.Add(New BenchmarkManager().CalculateBenchmark(list.Take(1), False))
                                  ' No total and no area: nothing to grade.
                                  selectedBenchmark = Nothing
                                  total = 0 : grossArea = 0
                                  out.Add(New BenchmarkManager().CalculateBenchmark(list, False))
                                  ' No country, a building type, and a benchmark without areas: graded by type.
                                  selectedBenchmark = Nothing
                                  selectedCountry = Nothing : total = 150 : grossArea = 1000
                                  ' No country is selected. The added benchmark has no areas and
                                  ' matches office, so 150 falls between 100 and 200 and grades B.
                                  out.Add(New BenchmarkManager().CalculateBenchmark(list.Concat({bench("no areas", Nothing, "office", #2018-01-01#)}), False))
                                  Return out
                              End Function)
            Assert.Equal({"A", "B", "B", "C", "D", "F", "G", "G", "NA", "both, newer", "NC", "NA", "B"}, grades)
        Finally
            F.UI(Sub()
                     grossArea = saved.Item1 : total = saved.Item2 : selectedCountry = saved.Item3 : selectedBuildingType = saved.Item4
                     selectedBenchmark = Nothing
                 End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub QuintilesMapToOnePaletteInTheViewAndTheChartAndOthersToGray()
        RoundTrip()
        Dim mat = F.UI(Function() materials.Materials.First(Function(m) m.Elements.Count > 0))
        Dim el = mat.Elements(0).Id
        ' 0 and 6 lie outside the quintile range and must fall back to the gray triple in the
        ' view.
        For Each q In {0, 1, 2, 3, 4, 5, 6}
            For Each button In {F.Pane.tsbImpact, F.Pane.tsbIntensity}
                F.UI(Sub()
                         results = New ResultCollection
                         ' results is replaced by one row whose quintiles are both q, so the
                         ' colour checked comes only from q.
                         results.Results.Add(New ResultInfo(1, mat.Name, mat.Category, mat.Family, mat.Type, mat.Class, 1.0, 1.0, 100, q, q, "", "1", "x", False, "", " ", mat.Thickness))
                         F.Pane.PopulateChart()
                         ' Checked is set to False first, so the click always turns colouring on,
                         ' whatever state the previous pass left.
                         button.Checked = False
                         button.PerformClick()
                     End Sub)
                Dim c = View.GetElementOverrides(el).ProjectionFillColor
                Assert.Equal(Palette(q), (c.Red, c.Green, c.Blue))
                F.UI(Sub() button.PerformClick())
                Assert.Null(View.GetElementOverrides(el).ProjectionFillColor)
            Next
            Dim series = F.UI(Function() CType(Internal(F.Pane.Graphics.Series, "Items"), List(Of Syncfusion.Windows.Forms.Chart.ChartSeries)).Single())
            Dim brush = series.Styles(0).Interior
            ' In the chart, quintiles 1 to 5 give a brush in the palette colour. Any other
            ' quintile leaves the Interior brush as Nothing.
            If q >= 1 AndAlso q <= 5 Then
                Dim b = CType(Internal(brush, "BackColor"), System.Drawing.Color)
                Assert.Equal(Palette(q), (b.R, b.G, b.B))
            Else
                Assert.Null(brush)
            End If
        Next
        Assert.Empty(F.TakeDialogs())
    End Sub

    ''' <summary>Runs the action with the service's web endpoint reached through a relay; returns the relay's answers.</summary>
    Private Function Record(action As Action) As List(Of String)
        ' Listening on port 0 makes the system pick a free loopback port. The probe is stopped so
        ' the HttpListener can bind that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim relay = $"http://127.0.0.1:{CType(probe.LocalEndpoint, IPEndPoint).Port}/"
        probe.Stop()
        Dim answers As New List(Of String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add(relay)
        listener.Start()
        Dim worker As New Thread(Sub()
                                     Try
                                         Do
                                             ' GetContext blocks until a request arrives. When
                                             ' listener.Stop runs in the Finally block it throws,
                                             ' and the outer Catch ends the thread quietly.
                                             Dim ctx = listener.GetContext()
                                             Try
                                                 Using wc As New WebClient(), body As New MemoryStream()
                                                     ' The Authorization header and body are copied, and
                                                     ' the request is sent on as a POST to the same path
                                                     ' on the real service. So the pane talks to the
                                                     ' service unchanged, and the answer is recorded.
                                                     wc.Headers("Authorization") = ctx.Request.Headers("Authorization")
                                                     ctx.Request.InputStream.CopyTo(body)
                                                     Dim answer = wc.UploadData(F.BaseUrl & ctx.Request.Url.PathAndQuery.TrimStart("/"c), "POST", body.ToArray())
                                                     SyncLock answers : answers.Add(Text.Encoding.UTF8.GetString(answer)) : End SyncLock
                                                     ctx.Response.OutputStream.Write(answer, 0, answer.Length)
                                                 End Using
                                             Catch ex As WebException
                                                 ' If forwarding fails, the pane receives 502 instead
                                                 ' of a hanging request.
                                                 ctx.Response.StatusCode = 502
                                             End Try
                                             ctx.Response.Close()
                                         Loop
                                     Catch ex As Exception
                                     End Try
                                 End Sub) With {.IsBackground = True}
        worker.Start()
        Dim url = Seltator.Properties.Settings.Default.ServiceUrl
        Try
            ' ServiceUrl is swapped only while the action runs. The Finally block restores it and
            ' stops the listener, even when the action throws.
            Seltator.Properties.Settings.Default.ServiceUrl = relay
            action()
            ' The wait is up to 50 Settle rounds for the two expected answers. Fewer may be
            ' returned, and the caller's Count assert reports that.
            For i = 1 To 50
                If answers.Count >= 2 Then Exit For
                F.Settle()
            Next
        Finally
            Seltator.Properties.Settings.Default.ServiceUrl = url
            listener.Stop()
        End Try
        Return answers
    End Function
End Class
