' Configures an editable settings grid over the shared ini collection and watches edits to its
' available-units text. It also runs the server calculation round trip: the shared material list
' becomes an API request, the returned rows fill the results grid, and the total and benchmark
' icon are updated. State passes between these methods through ModPublic fields. Roundtrip needs
' materials to be calculated first, and it rewrites results, total, apimaterials and
' additionalFields. UpdateBenchmark reads that total afterwards. The two edit handlers pair
' through curAvailableUnits, so BeginEdit must run before EndEdit for the comparison to mean
' anything.
Imports Seltator
Imports System.Collections.ObjectModel
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Styles
Imports Syncfusion.WinForms.DataGrid.Interactivity
Imports Syncfusion.WinForms.Controls
Imports Syncfusion.WinForms.Input
Imports Autodesk.Revit.UI
Imports System.ComponentModel
Imports Syncfusion.WinForms.DataGrid.Events

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds the ini grid from scratch on each call and binds it to ModPublic.iniCollection,
    ''' creating the collection and a seed row when none exist. Any exception is reported in a Revit
    ''' TaskDialog instead of being thrown.
    ''' </summary>
    Sub PopulateIniSettings()
        ' setup default ini
        If ModPublic.iniCollection Is Nothing Then ModPublic.iniCollection = New ObservableCollection(Of IniInfo)
        ' Seeds only when the collection is empty, so rows already loaded or edited are kept. The
        ' seed row is the Walls category, with volume as its default unit, all four unit words
        ' available, and the building group.
        If ModPublic.iniCollection.Count = 0 Then
            ModPublic.iniCollection.Add(New IniInfo(1, "Walls", "volume", "count,area,volume,length", "building", True))
        End If
        Try
            Dim units As New ObservableCollection(Of UnitInfo) From {
            New UnitInfo("Area"),
            New UnitInfo("Volume"),
            New UnitInfo("Length"),
            New UnitInfo("Pieces")
        }
            Dim groups As New ObservableCollection(Of GroupInfo) From {
            New GroupInfo("building"),
            New GroupInfo("mechanical"),
            New GroupInfo("plumbingAndPiping"),
            New GroupInfo("electrical"),
            New GroupInfo("external")
        }

            ' Turning off auto-generation and clearing first means only the five columns below
            ' appear, and a repeated call does not add a second set.
            SfDataGrid5.AutoGenerateColumns = False
            SfDataGrid5.Columns.Clear()
            SfDataGrid5.SortColumnDescriptions.Clear()
            SfDataGrid5.Columns.Add(New GridTextColumn With {
            .MappingName = "Id", .HeaderText = "Id",
            .MinimumWidth = 100, .AllowEditing = False
            })

            SfDataGrid5.Columns.Add(New GridTextColumn With {
            .MappingName = "Name", .HeaderText = "Category",
            .MinimumWidth = 200, .AllowEditing = False
            })
            ' The unit drop-down gets its list per row from IniUnitSelector instead of a fixed
            ' DataSource, so the choices can differ from row to row.
            SfDataGrid5.Columns.Add(New GridComboBoxColumn With {
    .MappingName = "DefaultUnit",
    .HeaderText = "Unit",
    .DisplayMember = "UnitItem",
    .ValueMember = "UnitItem",
    .DropDownStyle = Syncfusion.WinForms.ListView.Enums.DropDownStyle.DropDownList,
    .IDataSourceSelector = New IniUnitSelector,
    .Width = 100
})
            ' Free text, comma-separated as in the seed row; the begin and end edit handlers
            ' compare its value before and after editing.
            SfDataGrid5.Columns.Add(New GridTextColumn With {
            .MappingName = "AvailableUnits", .HeaderText = "Available Units",
            .MinimumWidth = 200, .AllowEditing = True
            })

            ' The group list is fixed, and DropDownList style means only those five names can be
            ' picked, not typed.
            SfDataGrid5.Columns.Add(New GridComboBoxColumn With {
            .MappingName = "Group",
            .HeaderText = "Group",
            .DisplayMember = "GroupItem",
            .ValueMember = "GroupItem",
            .DropDownStyle = Syncfusion.WinForms.ListView.Enums.DropDownStyle.DropDownList,
            .DataSource = groups,
            .Width = 200,
            .AllowSorting = True
        })

            SfDataGrid5.Columns("Id").Visible = True


            ' option settings
            With SfDataGrid5
                .SelectionMode = Syncfusion.WinForms.DataGrid.Enums.GridSelectionMode.Single
                .AutoSizeColumnsMode = Syncfusion.WinForms.DataGrid.Enums.AutoSizeColumnsMode.Fill
                ' A single click opens the editor, which raises CurrentCellBeginEdit and records
                ' the starting value.
                .EditMode = Syncfusion.WinForms.DataGrid.Enums.EditMode.SingleClick
                .ShowHeaderToolTip = True
                .ShowToolTip = True
                ' Hover tooltips raise ToolTipOpening, where the AvailableUnits hint text is
                ' filled in.
                .ToolTipOption.ToolTipMode = Syncfusion.WinForms.DataGrid.Enums.ToolTipMode.OnHover
                .Style.ButtonStyle.BackColor = Color.White
                .Style.ButtonStyle.PressedBackColor = Color.White

                .AllowFiltering = False
                .AllowGrouping = True     ' <- Enables grouping
                .ShowGroupDropArea = False
            End With
            ' Sorting is added after SortColumnDescriptions was cleared, so the grid ends up with
            ' exactly one ascending sort on Name.
            Dim sortDescription As New SortColumnDescription()
            sortDescription.ColumnName = "Name"
            sortDescription.SortDirection = System.ComponentModel.ListSortDirection.Ascending
            SfDataGrid5.SortColumnDescriptions.Add(sortDescription)

            ' Clearing the source before reassigning it makes the grid rebind even when the same
            ' collection instance is set again.
            SfDataGrid5.DataSource = Nothing
            SfDataGrid5.DataSource = ModPublic.iniCollection

        Catch ex As Exception
            TaskDialog.Show("PopulateIniSettings", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the AvailableUnits editor value in the shared curAvailableUnits when editing starts,
    ''' so CurrentCellEndEdit can tell whether it changed. Other columns are ignored, and errors are
    ''' swallowed so editing carries on.
    ''' </summary>
    Private Sub SfDataGrid5_CurrentCellBeginEdit(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CurrentCellBeginEditEventArgs) Handles SfDataGrid5.CurrentCellBeginEdit

        Dim column As GridColumn = e.DataColumn.GridColumn
        Try
            If column.MappingName = "AvailableUnits" Then
                ModPublic.curAvailableUnits = SfDataGrid5.CurrentCell.CellRenderer.GetControlValue
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Compares the final AvailableUnits text with the value saved at edit start and only shows the
    ''' restart notice when they differ. An unchanged value, or an edit in another column, shows
    ''' nothing.
    ''' </summary>
    Private Sub SfDataGrid5_CurrentCellEndEdit(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.CurrentCellEndEditEventArgs) Handles SfDataGrid5.CurrentCellEndEdit

        Dim column As GridColumn = e.DataColumn.GridColumn
        Try
            If column.MappingName = "AvailableUnits" Then
                If Not CStr(SfDataGrid5.CurrentCell.CellRenderer.GetControlValue) = ModPublic.curAvailableUnits Then MessageBox.Show("Restart Revit to implement the changes", "AvailableUnits", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds two tooltip lines for every hovered column, but gives them text only in the
    ''' AvailableUnits column, listing the accepted unit words.
    ''' </summary>
    Private Sub SfDataGrid5_ToolTipOpening(sender As Object, e As Syncfusion.WinForms.DataGrid.Events.ToolTipOpeningEventArgs) Handles SfDataGrid5.ToolTipOpening

        Dim in1 As New ToolTipItem()
        Dim in2 As New ToolTipItem()

        Try
            ' Both items must be added before they are indexed as 0 and 1 below.
            e.ToolTipInfo.Items.AddRange({in1, in2})

            e.ToolTipInfo.Items(0).Style.Font = New System.Drawing.Font("Segoe UI", 9)
            e.ToolTipInfo.Items(1).Style.Font = New System.Drawing.Font("Segoe UI", 9)
            If e.Column.MappingName = "AvailableUnits" Then
                e.ToolTipInfo.Items(0).Text = "To add an available unit, use one of these valid definitions:"
                e.ToolTipInfo.Items(1).Text = "count, area, volume, length"
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Resets results before the round trip, so an early exit in Roundtrip (no login, no materials)
    ''' leaves an empty result collection rather than the previous run.
    ''' </summary>
    Private Sub tsbRoundtrip_Click(sender As Object, e As EventArgs) Handles tsbRoundtrip.Click

        ModPublic.results = New ResultCollection


        Roundtrip()
    End Sub

    Private Sub tsbGetResults_Click(sender As Object, e As EventArgs) Handles tsbGetResults.Click

    End Sub
    ''' <summary>
    ''' Checks login and material state, flattens the materials into API objects, requests the LCA
    ''' calculation, and turns the returned rows into ResultInfo entries. Each returned row is also
    ''' matched back to its material by Id.
    ''' </summary>
    Sub Roundtrip()

        'Local token exists?
        Dim currentUser As New User


        Try
            ' A failed load is ignored; the empty-token check below then stops the round trip.
            currentUser.Load()
        Catch ex As Exception
        End Try
        ' The token must be non-empty and expire strictly after now; an expiry equal to the
        ' current time counts as expired.
        If String.IsNullOrEmpty(currentUser.Token) OrElse currentUser.ExpiredDateTime <= DateTime.Now Then
            MessageBox.Show("Please login first to get results from the server", "Server roundtrip", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If ModPublic.materials Is Nothing Then
            MessageBox.Show("Please do material calculation in Materials tab first", "Roundtrip", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


        'Add additional fields for roundtrip
        If ModPublic.additionalFields Is Nothing Then ModPublic.additionalFields = New List(Of String)
        ' Rebuilt on every run from revitFields, then revitFields2, in that order; a name present
        ' in both lists is added twice.
        ModPublic.additionalFields.Clear()
        If Not ModPublic.revitFields Is Nothing AndAlso ModPublic.revitFields.Count > 0 Then
            For Each field As String In ModPublic.revitFields
                ModPublic.additionalFields.Add(field)
            Next
        End If
        If Not ModPublic.revitFields2 Is Nothing AndAlso ModPublic.revitFields2.Count > 0 Then
            For Each field As String In ModPublic.revitFields2
                ModPublic.additionalFields.Add(field)
            Next
        End If
        ModPublic.apimaterials = New List(Of Seltator.MaterialInfo)
        Dim apiInterface As New Seltator.Interface

        Try
            ' Any selectedUnits value other than exactly "Metric" takes the US branch, both here
            ' and in the quantity selection below.
            If ModPublic.selectedUnits = "Metric" Then
                thicknessunits = Seltator.UnitTypes.Metric
            Else
                thicknessunits = Seltator.UnitTypes.UnitedStates
            End If
            For Each m As MaterialInfo In ModPublic.materials.Materials
                ' Materials whose unit is "SKIP" in any letter case are left out of the request,
                ' so they can never come back as results.
                If Not m.Unit.ToUpper = "SKIP" Then
                    ' make clean list to be thrown into API
                    Dim mat As New Seltator.MaterialInfo(m.Id, m.CategoryId)
                    mat.Family = m.Family
                    mat.Type = m.Type
                    mat.[Class] = m.[Class]

                    mat.Material = m.Name
                    mat.ResourceId = m.ResourceId
                    ' The material's Unit picks the quantity field and unit label. For example,
                    ' Metric with Area sends m.Area as "M2", while US with Area sends m.AreaSqFt
                    ' as "SQ FT". Pieces sends Pcs as "UNIT" in both systems. This match is
                    ' case-sensitive, so any other Unit text leaves Quantity and Unit at their
                    ' defaults.
                    If ModPublic.selectedUnits = "Metric" Then
                        Select Case m.Unit
                            Case "Volume"
                                mat.Quantity = m.Volume
                                mat.Unit = "M3"
                            Case "Area"
                                mat.Quantity = m.Area
                                mat.Unit = "M2"
                            Case "Length"
                                mat.Quantity = m.Length
                                mat.Unit = "M"
                            Case "Pieces"
                                mat.Quantity = m.Pcs
                                mat.Unit = "UNIT"

                        End Select
                    Else

                        Select Case m.Unit
                            Case "Volume"
                                mat.Quantity = m.VolumeCuFt
                                mat.Unit = "CU FT"
                            Case "Area"
                                mat.Quantity = m.AreaSqFt
                                mat.Unit = "SQ FT"
                            Case "Length"
                                mat.Quantity = m.LengthFt
                                mat.Unit = "FT"
                            Case "Pieces"
                                mat.Quantity = m.Pcs
                                mat.Unit = "UNIT"

                        End Select

                    End If
                    ' All measures are copied whatever unit was chosen above. Structural is always
                    ' sent as False, and MaterialGroup takes the StructuralMaterial value.
                    mat.ThicknessIn = m.ThicknessIn
                    mat.Thickness = m.Thickness
                    mat.IsValidThickness = m.IsValidThickness
                    mat.Structural = False
                    mat.Composite = m.Composite
                    mat.Area = m.Area
                    mat.Volume = m.Volume
                    mat.Length = m.Length
                    mat.LengthFt = m.LengthFt
                    mat.AreaSqFt = m.AreaSqFt
                    mat.VolumeCuFt = m.VolumeCuFt
                    mat.VolumeCuYd = m.VolumeCuYd
                    mat.Mass = m.Mass
                    mat.Pcs = m.Pcs
                    mat.Category = m.Category
                    mat.Type = m.Type
                    mat.Comment = m.Comment
                    mat.UnitCost = m.UnitCost
                    Dim allparameters As IEnumerable(Of KeyValuePair(Of String, String))
                    ' Union drops pairs that are identical in both dictionaries. A key present in
                    ' both with different values makes ToDictionary throw, which the outer Catch
                    ' reports, and the whole round trip stops.
                    allparameters = m.Parameters.Union(m.Parameters2)
                    Dim allparameters2 As Dictionary(Of String, String)
                    allparameters2 = allparameters.ToDictionary(Function(p) p.Key, Function(p) p.Value)
                    mat.ExtraInfo = allparameters2
                    mat.MaterialGroup = m.StructuralMaterial
                    mat.UserClassification = m.UserClassification
                    mat.ResourceId = m.ResourceId

                    ModPublic.apimaterials.Add(mat)

                End If
            Next
            'get results
            Dim calculationResults As IEnumerable(Of CalculationResult)

            ' The bypassCache flag is sent with this one request and cleared straight after, so
            ' later runs go back to the default.
            calculationResults = apiInterface.StartCalculationRequest("LCA", ModPublic.apimaterials, revitVersion, pluginVersion, ModPublic.additionalFields, ModPublic.grossArea, thicknessunits, securityToken, OriginatingSystem, ModPublic.bypassCache)
            ModPublic.bypassCache = False

            ' When the start request returns nothing, the result is requested again through
            ' GetCalculationResult with the same version and token values.
            If calculationResults Is Nothing Then
                calculationResults = apiInterface.GetCalculationResult("LCA", revitVersion, pluginVersion, securityToken)

            End If

            ' The tab switches to Results before either outcome, so the no-result state below is
            ' shown there too.
            TabControl.SelectedTab = TabResults

            ' With still no results, the grid is emptied and the total label shows only its unit
            ' captions. The benchmark shows image 7, the same image UpdateBenchmark uses for an
            ' unknown letter, and the DiaResults dialog opens.
            If calculationResults Is Nothing Then
                SfDataGrid3.DataSource = Nothing
                tslTotal.Text = "kg CO₂e/m²" & vbNewLine & "ton CO₂e"
                tsbBenchmark.Image = ImageList1.Images(7)
                tsbBenchmark.ImageScaling = ToolStripItemImageScaling.None
                Dim dia As New DiaResults
                dia.ShowDialog()

                Exit Sub
            End If

            ' The total and collection are reset here so the loop accumulates only this response.
            ModPublic.total = 0
            ModPublic.results = New ResultCollection
            Dim scopetotals As New List(Of Tuple(Of String, String, Boolean))

            For Each r As Seltator.CalculationResult In calculationResults
                Dim ifc = r.IFCMaterial
                Dim category = r.Category
                Dim elemType = r.Type
                Dim clas = r.Class
                Dim warning = r.Warning
                Dim id = r.IdData
                Dim dataLabel = r.DataLabel
                Dim usercl = r.UserClassification
                ' ResultAbsolute is divided by 1000 and rounded to one decimal, for example 12345
                ' becomes 12.3. The total sums these rounded values, and UpdateBenchmark labels
                ' that sum as ton CO₂e. Math.Round defaults to rounding half to even.
                Dim absk As Double = Math.Round(r.ResultAbsolute / 1000, 1)
                Dim intk As Double = Math.Round(r.ResultByVolume, 1)
                Dim abspercent As Double = Math.Round(r.PercentOfTotal, 1)
                ' Both quintiles are rounded to whole numbers.
                Dim relshare As Double = Math.Round(r.IntensityQuintile)
                Dim absq As Double = Math.Round(r.AbsoluteShareQuintile)
                Dim thk As Double = r.Thickness

                ' Rows with a blank id or the data label "none" are skipped entirely, adding no
                ' result row, no total and no mapping.
                If Not id.Trim = "" And Not dataLabel = "none" Then
                    ' A warning starting with "no quantity", in any letter case, zeroes both
                    ' quintiles but keeps the absolute values.
                    If warning.ToLower.StartsWith("no quantity") Then
                        absq = 0.0
                        relshare = 0.0
                    End If
                    ' Only the first material with a matching Id is used. A result with no
                    ' matching material adds neither a row nor anything to the total.
                    Dim m As MaterialInfo = ModPublic.materials.Materials.FirstOrDefault(Function(p) p.Id = id) ' here id = RevitId
                    Dim familyName As String 'In few cases the ifc-id (r.IFCMaterial) was being added as the family (m.Family) instead of (k.Family), for most elements family is an empty String ''
                    If Not m Is Nothing Then
                        familyName = m.Family
                        ModPublic.results.Results.Add(New ResultInfo(1, ifc, category, familyName, elemType, clas, absk, intk, abspercent, relshare, absq, warning, id, dataLabel, m.Composite, usercl, " ", thk))
                        ModPublic.total += absk
                    End If
                    ' The same lookup as above; the matched material is marked as mapped and keeps
                    ' the data label it was mapped to.
                    Dim k As MaterialInfo = ModPublic.materials.Materials.FirstOrDefault(Function(p) p.Id = id) ' here id = RevitId

                    If Not k Is Nothing Then
                        k.ResourceId = r.IdData
                        k.MappedMaterial = dataLabel
                        k.Mapped = True
                    End If
                End If

            Next

            ' The grid shows only the rows added in this run, since results was recreated above.
            SfDataGrid3.DataSource = ModPublic.results.Results

            ' When ignore2d is set, the ignore2dResults predicate filters the view, and
            ' RefreshFilter applies it to the rows already bound.
            If ModPublic.ignore2d = True Then
                SfDataGrid3.View.Filter = New Predicate(Of Object)(AddressOf ignore2dResults)
                SfDataGrid3.View.RefreshFilter(False)
            End If

            ' The chart and benchmark are refreshed only after total and results are final;
            ' scopeChanged is then cleared.
            PopulateChart()
            UpdateBenchmark()
            ModPublic.scopeChanged = False

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Roundtrip")
        End Try

    End Sub

    ''' <summary>
    ''' Shows intensity and absolute total, then picks the benchmark image from the letter
    ''' BenchmarkManager returns. Errors are shown in a message box.
    ''' </summary>
    Sub UpdateBenchmark()
        Try

            ' Intensity divides the total in tons by gross area over 1000, giving kg per square
            ' metre. For example, a total of 500 and a gross area of 2000 give 500 / 2 = 250 kg
            ' CO₂e/m².
            tslTotal.Text = Math.Round(ModPublic.total / (ModPublic.grossArea / 1000), 2).ToString & " kg CO₂e/m²" & vbNewLine & Math.Round(ModPublic.total, 0).ToString & " ton CO₂e"
            Dim bm As New BenchmarkManager
            Dim bmletter As String = bm.CalculateBenchmark(ModPublic.Benchmarks, False)
            ' Letters A to G map to images 0 to 6 in order; any other letter, including an empty
            ' one, gets image 7.
            Select Case bmletter
                Case "A"
                    tsbBenchmark.Image = ImageList1.Images(0)
                Case "B"
                    tsbBenchmark.Image = ImageList1.Images(1)
                Case "C"
                    tsbBenchmark.Image = ImageList1.Images(2)
                Case "D"
                    tsbBenchmark.Image = ImageList1.Images(3)
                Case "E"
                    tsbBenchmark.Image = ImageList1.Images(4)
                Case "F"
                    tsbBenchmark.Image = ImageList1.Images(5)
                Case "G"
                    tsbBenchmark.Image = ImageList1.Images(6)
                Case Else
                    tsbBenchmark.Image = ImageList1.Images(7)
            End Select
            ' Turning scaling off draws the benchmark image at its own size instead of fitting it
            ' to the button.
            tsbBenchmark.ImageScaling = ToolStripItemImageScaling.None

        Catch ex As Exception
            MessageBox.Show(ex.Message, "UpdateBenchmark")
        End Try
    End Sub

End Class
