' The partial ucLCA code sends the material take-off to Seltator.Interface for calculation,
' refreshes the material, benchmark and resource libraries, and shows a material cache in a grid.
' Cloud copies each non-skipped ElvoVio.MaterialInfo from materials into a Seltator.MaterialInfo,
' then passes the list with shared state such as additionalFields, thicknessunits and
' securityToken. The resource update runs on BackgroundWorker1: DoWork stores its result in
' retResources, which RunWorkerCompleted reads afterwards. PopulateCache must define SfDataGrid4's
' columns, since AutoGenerateColumns is off, before PopulateCacheGrid binds CacheInfo rows to
' them.
Imports System.Windows.Forms
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Enums
Imports Syncfusion.WinForms.DataGrid.Events

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Revit.Async

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl


    Public Sub Cloud()

        ' The materials collection must already hold a calculation, or Cloud stops here with only
        ' a message and sends nothing.
        If materials Is Nothing Then
            MessageBox.Show("Please do material calculation in Materials tab first", "Roundtrip", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If additionalFields Is Nothing Then
            additionalFields = New List(Of String)
        End If

        ' additionalFields is reused between calls, so it is cleared to stop fields piling up over
        ' repeated runs; revitFields come first, then revitFields2, and duplicates are kept.
        additionalFields.Clear()
        If revitFields IsNot Nothing AndAlso revitFields.Count > 0 Then
            For Each field In revitFields
                additionalFields.Add(field)
            Next
        End If

        If revitFields2 IsNot Nothing AndAlso revitFields2.Count > 0 Then
            For Each field In revitFields2
                additionalFields.Add(field)
            Next
        End If

        ' apimaterials is rebuilt on every call, so only the current materials are sent.
        apimaterials = New List(Of Seltator.MaterialInfo)
        Try
            'thickness unit
            If selectedUnits = "Metric" Then
                ' Any selectedUnits value other than exactly "Metric" (the comparison is
                ' case-sensitive) selects imperial thickness units.
                thicknessunits = Seltator.UnitTypes.Metric
            Else
                thicknessunits = Seltator.UnitTypes.Imperial
            End If
            For Each m As ElvoVio.MaterialInfo In materials.Materials    'materialinfo    
                ' ToUpper makes "Skip", "skip" and "SKIP" all excluded; a Unit of Nothing throws
                ' here, and the Catch below shows the message so nothing is sent.
                If m.Unit.ToUpper <> "SKIP" Then
                    Dim mi As New Seltator.MaterialInfo(m.Id, m.CategoryId)
                    mi.Family = m.Family
                    mi.Type = m.Type
                    mi.Class = m.Class
                    mi.Material = m.Name
                    mi.ResourceId = m.ResourceId
                    ' The Unit value picks which measure becomes Quantity: an "Area" material
                    ' sends m.Area with "M2" in metric, but m.AreaSqFt with "SQ FT" otherwise;
                    ' "Pieces" sends Pcs as "UNIT" in both systems.
                    If selectedUnits = "Metric" Then
                        ' A Unit other than Volume, Area, Length or Pieces matches no Case, so
                        ' Quantity and Unit keep whatever the Seltator.MaterialInfo constructor
                        ' gave them.
                        Select Case m.Unit
                            Case "Volume"
                                mi.Quantity = m.Volume
                                mi.Unit = "M3"
                            Case "Area"
                                mi.Quantity = m.Area
                                mi.Unit = "M2"
                            Case "Length"
                                mi.Quantity = m.Length
                                mi.Unit = "M"
                            Case "Pieces"
                                mi.Quantity = m.Pcs
                                mi.Unit = "UNIT"
                        End Select
                    Else
                        Select Case m.Unit
                            Case "Volume"
                                mi.Quantity = m.VolumeCuFt
                                mi.Unit = "CU FT"
                            Case "Area"
                                mi.Quantity = m.AreaSqFt
                                mi.Unit = "SQ FT"
                            Case "Length"
                                mi.Quantity = m.LengthFt
                                mi.Unit = "FT"
                            Case "Pieces"
                                mi.Quantity = m.Pcs
                                mi.Unit = "UNIT"
                        End Select
                    End If

                    ' thickness
                    mi.ThicknessIn = m.ThicknessIn
                    mi.Thickness = m.Thickness
                    mi.IsValidThickness = m.IsValidThickness

                    ' Structural is always False; the material's structural group travels in
                    ' MaterialGroup instead.
                    mi.Structural = False
                    mi.Composite = m.Composite
                    ' Every raw measure in both unit systems is copied whatever Unit was chosen,
                    ' so the receiver gets them all alongside Quantity.
                    mi.Area = m.Area
                    mi.Volume = m.Volume
                    mi.Length = m.Length
                    mi.LengthFt = m.LengthFt
                    mi.AreaSqFt = m.AreaSqFt
                    mi.VolumeCuFt = m.VolumeCuFt
                    mi.VolumeCuYd = m.VolumeCuYd
                    mi.Mass = m.Mass
                    mi.Pcs = m.Pcs
                    mi.Category = m.Category
                    mi.Type = m.Type
                    mi.Comment = m.Comment
                    mi.UnitCost = m.UnitCost

                    ' A parameter key found in both Parameters and Parameters2 is sent once, with
                    ' the Parameters2 value, as the grid shows it.
                    mi.ExtraInfo = (From p In m.Parameters.Union(m.Parameters2) Group By p.Key Into g = Group).ToDictionary(Function(p) p.Key, Function(p) p.g.Last().Value)

                    mi.MaterialGroup = m.StructuralMaterial
                    mi.UserClassification = m.UserClassification
                    apimaterials.Add(mi)
                End If
            Next


            Dim i As New Seltator.Interface

            ' The call passes "LCA" with the rebuilt list; an exception from it or from the loop
            ' above is shown under the title "Cloud" and ends the method.
            i.StartCalculationOnWeb("LCA", apimaterials, revitVersion, pluginVersion, additionalFields, grossArea, thicknessunits, securityToken, OriginatingSystem)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cloud")

        End Try

    End Sub


    Private Sub tsbWriteExcel_Click(sender As Object, e As EventArgs) Handles tsbWriteExcel.Click

        Dim i As New Seltator.Interface
        ' The workbook path is built from the roaming %Appdata% folder, the same path that
        ' tsbWriteAll_Click uses.
        Dim filepath As String = System.Environment.ExpandEnvironmentVariables("%Appdata%") & "\\Seltator\\LCA2021\\LCA.xlsx"
        i.TestWriteExcel(filepath, revitVersion, pluginVersion)

    End Sub

    Private Sub tsbWriteAll_Click(sender As Object, e As EventArgs) Handles tsbWriteAll.Click
        Try
            Dim i As New Seltator.Interface
            Dim filepath As String = System.Environment.ExpandEnvironmentVariables("%Appdata%") & "\\Seltator\\LCA2021\\LCA.xlsx"
            ' TestWriteAll runs before TestGetResults on the same workbook path, so the results
            ' are read after the write.
            i.TestWriteAll(filepath, revitVersion, pluginVersion)
            i.TestGetResults(filepath, revitVersion, pluginVersion)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "TestGetResults")
        End Try

    End Sub

    Public Sub updateMaterials()

        Try
            Dim i As New Seltator.Interface
            Dim success As Boolean = i.UpdateMaterials(materialsPath, securityToken)
            ' Only a successful update stamps the date, formatted as a short date in the current
            ' culture.
            If success = True Then
                SettingsInfo.LibraryUpdated = Today.ToShortDateString
                ' Reassigning SelectedObject and calling Refresh makes the property grid show the
                ' new date.
                PropertyGridSettings.SelectedObject = SettingsInfo
                PropertyGridSettings.Refresh()
                libraryUpdated = SettingsInfo.LibraryUpdated
                ' The date is stored in SettingsInfo, the libraryUpdated field and My.Settings;
                ' Save persists it beyond the session.
                My.Settings.libraryupdated = libraryUpdated
                My.Settings.Save()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "UpdateMaterials")
        End Try
    End Sub
    Public Sub updateBenchmarks()
        Try
            Dim i As New Seltator.Interface
            ' The return value is ignored, so no date or settings change follows this update.
            i.UpdateBenchmarks(benchmarksPath, securityToken)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "UpdateBenchmarks")
        End Try

    End Sub
    Public Sub updateBenchmarks2()
        Try
            Dim i As New Seltator.Interface
            ' This writes to the same benchmarksPath as updateBenchmarks and shows errors under
            ' the same title.
            i.UpdateBenchmarks2(benchmarksPath, securityToken)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "UpdateBenchmarks")
        End Try
    End Sub
    Public Sub updateResources()
        Try
            ' RunWorkerAsync throws if the worker is still busy, so a second click during an
            ' update only shows that error.
            BackgroundWorker1.RunWorkerAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "UpdateResources")
        End Try

    End Sub
    ''' <summary>
    ''' Runs on a worker thread; an exception here reaches RunWorkerCompleted as e.Error, not the
    ''' Catch in updateResources.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object,
                                         e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim i As New Seltator.Interface

        ' The button belongs to the UI thread, so it is disabled there.
        Invoke(Sub() tsbDatabase.Enabled = False)
        retResources = i.UpdateResourceLibrary(materialsPath, tempPath, securityToken)

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object,
    e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        ' The button is enabled again in every outcome, error included, since RunWorkerCompleted
        ' is raised back on the thread that started the worker.
        tsbDatabase.Enabled = True
        ' A failed update is shown. Otherwise only a return value of 2 opens DiaResources; any
        ' other value just enables the button again.
        If e.Error IsNot Nothing Then
            MessageBox.Show(e.Error.Message, "UpdateResources")
        ElseIf retResources = 2 Then
            Dim diaResources As New DiaResources
            diaResources.ShowDialog()
        End If
    End Sub

    Private Sub tsbSerializeCache_Click(sender As Object, e As EventArgs) Handles tsbSerializeCache.Click
    End Sub

    Private Sub tsbDeserializeCache_Click(sender As Object, e As EventArgs) Handles tsbDeserializeCache.Click
    End Sub


    Private Sub tsbResetCache_Click(sender As Object, e As EventArgs) Handles tsbResetCache.Click

        Dim i As New Seltator.Interface
        ' cachepath and cachePath name the same member, since Visual Basic identifiers ignore
        ' case; the grid is rebuilt straight after the reset so it shows the cleared cache.
        i.ResetCache(cachepath)
        PopulateCacheGrid()

    End Sub


    Public Sub PopulateCache()

        Try
            ' Clearing first lets PopulateCache run more than once without duplicate columns; with
            ' AutoGenerateColumns off, only these twelve columns appear, and each MappingName must
            ' match a property of the bound CacheInfo rows.
            SfDataGrid4.Columns.Clear()
            SfDataGrid4.AutoGenerateColumns = False

            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Category", .HeaderText = "Category"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Class", .HeaderText = "Class"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Name", .HeaderText = "Name"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Type", .HeaderText = "Type"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Unit", .HeaderText = "Unit"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Thickness", .HeaderText = "Thickness"})

            ' The cache entry's Id is shown under the header "Key".
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Id", .HeaderText = "Key"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Mapped", .HeaderText = "Mapped Material"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Rbv", .HeaderText = "Rbv"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "UserClass", .HeaderText = "Classification"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Status", .HeaderText = "Status"})
            SfDataGrid4.Columns.Add(New GridTextColumn() With {.MappingName = "Warning", .HeaderText = "Warning"})

            With SfDataGrid4
                .AllowResizingColumns = True
                .SelectionMode = GridSelectionMode.Single
                ' Columns are sized to their header text, not to cell contents.
                .AutoSizeColumnsMode = AutoSizeColumnsMode.ColumnHeader
                .EditMode = EditMode.SingleClick
                .ShowHeaderToolTip = True
                .ShowToolTip = True
                .ToolTipOption.ToolTipMode = ToolTipMode.Popup
                .Style.ButtonStyle.BackColor = System.Drawing.Color.White
                .Style.ButtonStyle.PressedBackColor = System.Drawing.Color.White
                .AllowFiltering = False
                .AllowGrouping = True
                .ShowGroupDropArea = False
                .Dock = DockStyle.Fill
            End With


        Catch ex As Exception
            MessageBox.Show(ex.Message, "PopulateCache")
        End Try

    End Sub
    Public Sub PopulateCacheGrid()

        ' A fresh collection is built each time, so rows from the previous fill are not carried
        ' over.
        Dim caches As New CacheCollection
        Dim i As New Seltator.Interface
        Try
            ' Each cache entry's key carries the descriptive fields and its value is a six-item
            ' tuple, read in the order Item1 to Item6 below.
            For Each kvp In i.TestGetCache(cachePath)
                Dim cat As String = kvp.Key.Category
                Dim [Class] As String = kvp.Key.Class
                Dim name As String = kvp.Key.Name
                Dim type As String = kvp.Key.Type
                Dim unit As String = kvp.Key.Unit
                Dim thickness As Double = kvp.Key.Thickness
                Dim id As String = kvp.Value.Item1
                Dim mapped As String = kvp.Value.Item2
                ' Item3 of the cached value is the per-unit Double shown in the Rbv column.
                Dim rbv As Double = kvp.Value.Item3
                Dim userclass As String = kvp.Value.Item4
                Dim status As String = kvp.Value.Item5
                Dim warning As String = kvp.Value.Item6

                caches.Caches.Add(New CacheInfo(cat, [Class], name, type, unit, thickness, _
                                               id, mapped, rbv, userclass, status, warning))
            Next
            ' Unbinding before attaching the new list makes the grid rebuild its rows; if the loop
            ' throws, neither line runs and the grid keeps its previous rows.
            SfDataGrid4.DataSource = Nothing

            SfDataGrid4.DataSource = caches.Caches
        Catch ex As Exception
            MessageBox.Show(ex.Message, "PopulateCacheGrid")
        End Try
    End Sub


    Private Sub SfDataGrid4_ToolTipOpening(sender As Object, e As ToolTipOpeningEventArgs) Handles SfDataGrid4.ToolTipOpening

        Try
            ' Errors are swallowed, for example when the tooltip has no items, so the tooltip just
            ' keeps its default font.
            e.ToolTipInfo.Items(0).Style.Font = New Drawing.Font("Segoe UI", 9)

        Catch ex As Exception
        End Try

    End Sub
    Public Sub DeserializeCache()
    End Sub
    Public Sub SerializeCache()
    End Sub
    Private Sub ucLCA_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Resizing, moving or relocating the control all close any open dropdowns.
        closeDropdowns()
    End Sub

    Private Sub ucLCA_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        closeDropdowns()
    End Sub

    Private Sub ucLCA_Move(sender As Object, e As EventArgs) Handles Me.Move
        closeDropdowns()
    End Sub

    Private Async Sub Test()
        ' RevitTask.RunAsync runs the lambda where the Revit API may be called, collecting the
        ' Family elements of the active document; the awaited list is discarded.
        Await RevitTask.RunAsync(Function(app As UIApplication) New FilteredElementCollector(app.ActiveUIDocument.Document).OfClass(GetType(Family)).ToList())
    End Sub
End Class
