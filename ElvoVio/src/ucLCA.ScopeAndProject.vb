' Runs the LCA control's toolbar, scope tree and project property grid. Most toolbar clicks either
' call an update routine or set intEventFunction (and often resetOverrides), raise ExEvent and
' then read intEventExecuted. The scope tree is rebuilt from dictLinkedDocuments and dictPhases,
' and its check events update selectedLinkedDocuments, selectedPhase and scopeChanged, which
' tsbModelScope_Click reads. ReadCountriesAndBuildingTypes fills the lookup dictionaries that
' PopulateProject and the property grid handler index, so it must run before either. Project edits
' go back into shared fields, set the benchmark icon and are saved to My.Settings.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Serialization
Imports Syncfusion.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Syncfusion.WinForms.Core
Imports Autodesk.Revit.DB
Imports Group = Syncfusion.Data.Group
Imports System.Windows.Forms
Imports Document = Autodesk.Revit.DB.Document

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Selects the result rows that belong to the element last picked in the model. It first
    ''' expands the top-level groups whose category matches the element or mullion category. It then
    ''' adds each record whose class, family and type match the element and whose material matches:
    ''' by name, by name without underscores, or by one of the element's materials with or without
    ''' underscores. Mullion rows need only a matching class plus the mullion name or one of the
    ''' element's materials.
    ''' </summary>
    Private Sub tsbResultsFind_Click(sender As Object, e As EventArgs) Handles tsbResultsFind.Click
        Try
            'Exit if not previously selected in model
            If selectedElement Is Nothing Then
                System.Windows.Forms.MessageBox.Show("Nothing selected", "Find rows matching selected object", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' Clearing and collapsing first leaves only the current element's groups open and its
            ' rows selected.
            SfDataGrid3.ClearSelection()
            SfDataGrid3.CollapseAllGroup()


            With SfDataGrid3
                Dim intGroupExpanded = 0
                Dim intGroupExpanded2 = 0
                Dim blCategoryFound As Boolean = False
                Dim blCategoryFound2 As Boolean = False
                Dim f As Group
                Dim groups = SfDataGrid3.View.TopLevelGroup.Groups
                Dim intGroups As Integer = 0
                ' A group's category comes from its first record alone. Empty groups are skipped
                ' but still counted, so intGroups stays equal to the group index used below. If
                ' several groups match, the last one's index wins.
                For Each x In groups
                    If x.ItemsCount > 0 Then
                        Dim exResult As ResultInfo = x.Records(0).Data
                        If exResult.Category = selectedElementCategory Then
                            intGroupExpanded = intGroups
                            blCategoryFound = True
                        End If
                        If exResult.Category = selectedMullionCategory Then
                            intGroupExpanded2 = intGroups
                            blCategoryFound2 = True
                        End If
                    End If
                    intGroups += 1
                Next

                'Expand the topmost group - this has to be done only once.
                If blCategoryFound Then
                    f = SfDataGrid3.View.TopLevelGroup.Groups(intGroupExpanded)
                    SfDataGrid3.ExpandGroup(f)
                End If
                If blCategoryFound2 Then
                    f = SfDataGrid3.View.TopLevelGroup.Groups(intGroupExpanded2)
                    SfDataGrid3.ExpandGroup(f)
                End If

                ' The underscore-free variants let a name such as "Con_crete" match a row stored
                ' as "Concrete".
                Dim selectedElementNameNoUnderscores As String = selectedElementName.Replace("_", "")
                Dim listMaterialNames As New List(Of String)
                For Each m In selectedElementMaterials
                    listMaterialNames.Add(m.Replace("_", ""))
                Next
                For Each item As Syncfusion.Data.RecordEntry In SfDataGrid3.View.Records
                    Dim exResult As ResultInfo = TryCast(item.Data, ResultInfo)
                    'Select the RecordEntry with the matching material name
                    If selectedElementClass = exResult.Class AndAlso
                        selectedElementFamily = exResult.Family AndAlso
                        selectedElementType = exResult.Type AndAlso
                            (selectedElementName = exResult.Material Or selectedElementNameNoUnderscores = exResult.Material) Then
                        .SelectedItems.Add(exResult)
                    End If
                    If selectedElementClass = exResult.Class AndAlso
                        selectedElementFamily = exResult.Family AndAlso
                        selectedElementType = exResult.Type AndAlso
                            selectedElementMaterials.Contains(exResult.Material) Then
                        .SelectedItems.Add(exResult)
                    End If
                    If selectedElementClass = exResult.Class AndAlso
                        selectedElementFamily = exResult.Family AndAlso
                        selectedElementType = exResult.Type AndAlso
                            listMaterialNames.Contains(exResult.Material) Then
                        .SelectedItems.Add(exResult)
                    End If
                    If selectedMullionClass = exResult.Class AndAlso
                            selectedMullionName = exResult.Material Then
                        .SelectedItems.Add(exResult)
                    End If
                    If selectedMullionClass = exResult.Class AndAlso
                        selectedElementMaterials.Contains(exResult.Material) Then
                        .SelectedItems.Add(exResult)
                    End If
                Next
            End With
        Catch ex As Exception
            ' Any exception ends the search and is shown to the user. Rows selected before the
            ' error stay selected.
            System.Windows.Forms.MessageBox.Show(ex.Message, "FindRecords")
        End Try
    End Sub

    ''' <summary>
    ''' Starts from an empty material collection and raises function 5. SfDataGrid2 is rebound only
    ''' when intEventExecuted reports that the event ran.
    ''' </summary>
    Private Sub tsbLinkedDocs_Click(sender As Object, e As EventArgs)
        materials = New MaterialCollection
        intEventFunction = 5
        ExEvent.Raise()
        If intEventExecuted Then
            SfDataGrid2.DataSource = materials.Materials
        End If
    End Sub

    ''' <summary>
    ''' The button's checked state picks the mode for function 6: checked applies isolation
    ''' (resetOverrides False), unchecked asks it to clear overrides. With no selected elements the
    ''' button is unchecked again, so it never shows an isolation that did not run.
    ''' </summary>
    Private Sub tsbIsolateMaterials_Click(sender As Object, e As EventArgs) Handles tsbIsolateMaterials.Click
        Try
            If Not selectedElements Is Nothing AndAlso selectedElements.Count > 0 Then
                If tsbIsolateMaterials.Checked = True Then
                    resetOverrides = False
                Else
                    resetOverrides = True
                End If
                intEventFunction = 6
                ExEvent.Raise()
                If intEventExecuted Then
                End If
            Else
                tsbIsolateMaterials.Checked = False
                System.Windows.Forms.MessageBox.Show("No material has been selected", "Isolate materials", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tsbIsolate_Click(sender As Object, e As EventArgs) Handles tsbIsolate.Click
        IsolateInResults()
    End Sub

    ''' <summary>
    ''' Same flow as tsbIsolateMaterials_Click, but driven by tsbIsolate's checked state. Both raise
    ''' function 6 and share resetOverrides. Exceptions are swallowed.
    ''' </summary>
    Private Sub IsolateInResults()
        Try
            If Not selectedElements Is Nothing AndAlso selectedElements.Count > 0 Then
                If tsbIsolate.Checked = True Then
                    resetOverrides = False
                Else
                    resetOverrides = True
                End If
                intEventFunction = 6
                ExEvent.Raise()
                If intEventExecuted Then
                End If
            Else
                tsbIsolate.Checked = False
                System.Windows.Forms.MessageBox.Show("No material has been selected", "Isolate materials", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ContinueIsolate()
    End Sub

    ''' <summary>
    ''' Forces resetOverrides to True before raising function 6, so overrides are cleared whatever
    ''' either isolate button shows. The buttons' checked state is left untouched.
    ''' </summary>
    Public Sub resetIsolateOverrides()
        'Reset all view elements
        Try
            resetOverrides = True
            intEventFunction = 6
            ExEvent.Raise()
            If intEventExecuted Then
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Intensity and impact colouring exclude each other: checking this button unchecks tsbImpact
    ''' before raising function 7. Unchecking raises the same function with resetOverrides True so
    ''' the colours are cleared.
    ''' </summary>
    Private Sub tsbIntensity_Click(sender As Object, e As EventArgs) Handles tsbIntensity.Click
        Try
            If tsbIntensity.Checked Then
                tsbImpact.Checked = False
                resetOverrides = False
            Else
                resetOverrides = True
            End If
            intEventFunction = 7
            ExEvent.Raise()
            If intEventExecuted Then
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of tsbIntensity_Click, using function 8 and unchecking tsbIntensity instead.
    ''' </summary>
    Private Sub tsbImpact_Click(sender As Object, e As EventArgs) Handles tsbImpact.Click
        Try
            If tsbImpact.Checked Then
                tsbIntensity.Checked = False
                resetOverrides = False
            Else
                resetOverrides = True
            End If
            intEventFunction = 8
            ExEvent.Raise()
            If intEventExecuted Then
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the filter panel. A collapsed panel opens with a splitter distance of 80 and an up
    ''' arrow; an open panel collapses to distance 0 with a down arrow. The text and image always
    ''' describe the next click's action.
    ''' </summary>
    Private Sub tsbFilterResources_Click(sender As Object, e As EventArgs) Handles tsbFilterResources.Click
        cbEpd.ShowDropDown()
        'Collapse other dropdown controls
        closeDropdowns()
        If SplitContainer1.Panel1Collapsed Then
            tsbFilterResources.Image = ImageList1.Images("Up.ico")
            SplitContainer1.Panel1Collapsed = False
            SplitContainer1.SplitterDistance = 80
            tsbFilterResources.Text = "Hide filters"
        Else
            tsbFilterResources.Image = ImageList1.Images("Down.ico")
            SplitContainer1.Panel1Collapsed = True
            SplitContainer1.SplitterDistance = 0
            tsbFilterResources.Text = "Show filters"
        End If
    End Sub

    Private Sub tsbHelp_Click(sender As Object, e As EventArgs) Handles tsbHelp.Click
        ' Opens the help page through the shell's default handler.
        System.Diagnostics.Process.Start("https://support.example/integrations/")
    End Sub

    ''' <summary>
    ''' This button and tsbUpdateResources both call the same updateResources routine.
    ''' </summary>
    Private Sub tsbDatabase_Click(sender As Object, e As EventArgs) Handles tsbDatabase.Click
        updateResources()
    End Sub

    Private Sub tsbUpdateBenchmarks_Click(sender As Object, e As EventArgs) Handles tsbUpdateBenchmarks.Click
        updateBenchmarks()
    End Sub

    Private Sub tsbUpdateBenchmarks2_Click(sender As Object, e As EventArgs) Handles tsbUpdateBenchmarks2.Click
        updateBenchmarks2()
    End Sub

    Private Sub tsbUpdateMaterials_Click(sender As Object, e As EventArgs) Handles tsbUpdateMaterials.Click
        updateMaterials()
    End Sub

    Private Sub tsbUpdateResources_Click(sender As Object, e As EventArgs) Handles tsbUpdateResources.Click
        updateResources()
    End Sub

    Private Sub tsbUpdateResults_Click(sender As Object, e As EventArgs) Handles tsbUpdateResults.Click
        PopulateCacheGrid()
    End Sub

    ''' <summary>
    ''' Cloud runs only when a material collection exists and holds at least one material. Otherwise
    ''' the user is told to generate materials first.
    ''' </summary>
    Private Sub tsbCloud_Click(sender As Object, e As EventArgs) Handles tsbCloud.Click
        Try
            With Me
                Dim blGenerated As Boolean = False
                If materials IsNot Nothing AndAlso materials.Materials.Count > 0 Then
                    blGenerated = True
                    Cloud()
                End If
                If Not blGenerated Then
                    System.Windows.Forms.MessageBox.Show("Please generate materials first", "LCA in Cloud", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "LCAinCloud")
        End Try
    End Sub

    Public Sub ContinueTask()
    End Sub

    ''' <summary>
    ''' Rebuilds the scope tree. A failure is shown in a Revit task dialog, with the message used as
    ''' both title and text.
    ''' </summary>
    Public Sub ContinueExternal()
        Try
            PopulateTreeview()
        Catch ex As Exception
            Autodesk.Revit.UI.TaskDialog.Show(ex.Message, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the first tab and refreshes the scope. Categories are recollected only when
    ''' scopeChanged is set, either by Modelscope's handler or by earlier tree clicks.
    ''' </summary>
    Private Sub tsbModelScope_Click(sender As Object, e As EventArgs) Handles tsbModelScope.Click
        TabControl.SelectedIndex = 0
        Modelscope()
        If scopeChanged Then
            CollectCategories()
        End If
    End Sub

    ''' <summary>
    ''' Starts with an empty category collection and no selected links. This keeps the selection in
    ''' step with the rebuilt tree, whose link nodes start unchecked. Function 1 is raised, and the
    ''' tree is rebuilt only if intEventExecuted is set. Exceptions are swallowed.
    ''' </summary>
    Public Sub Modelscope()
        categories = New CategoryCollection
        selectedLinkedDocuments = New List(Of Document)
        Try
            intEventFunction = 1
            ExEvent.Raise()
            If intEventExecuted Then
                PopulateTreeview()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds four named root nodes, adds a child for each linked-document key and each phase key,
    ''' then checks the current phase, or "Consider all" when selectedPhase is Nothing. That lookup
    ''' is by key, so dictPhases must contain "Consider all" or selectedPhase.Name. If it does not,
    ''' the node indexer returns Nothing and the resulting exception goes to the task dialog.
    ''' </summary>
    Public Sub PopulateTreeview()
        Dim ndThis As TreeNode = Nothing
        Dim ndLinks As TreeNode = Nothing
        Dim ndDesignOptions As TreeNode = Nothing
        Dim ndPhases As TreeNode = Nothing
        Try
            TreeView1.Nodes.Clear()
            ' Checkboxes are switched on for the whole tree. The roots then have theirs removed
            ' one by one, so only child nodes can be checked.
            TreeView1.CheckBoxes = True
            TreeView1.Nodes.Clear()

            ndThis = TreeView1.Nodes.Add("Document", "This model")
            ndLinks = TreeView1.Nodes.Add("Linked documents", "Linked models")
            ndDesignOptions = TreeView1.Nodes.Add("Design options", "Design options")
            ndPhases = TreeView1.Nodes.Add("Phases", "Phases")

            ' HideCheckbox needs each node's Handle, so it can only run after the node has been
            ' added to the tree.
            Me.HideCheckbox(TreeView1, ndThis)
            Me.HideCheckbox(TreeView1, ndLinks)
            Me.HideCheckbox(TreeView1, ndDesignOptions)
            Me.HideCheckbox(TreeView1, ndPhases)

            If dictLinkedDocuments.Count > 0 Then
                For Each kvp In dictLinkedDocuments
                    ndLinks.Nodes.Add(kvp.Key, kvp.Key)
                Next
            End If

            If dictPhases.Count > 0 Then
                For Each keyvaluepair In dictPhases
                    ndPhases.Nodes.Add(keyvaluepair.Key, keyvaluepair.Key)
                Next
            End If

            If selectedPhase Is Nothing Then
                ' Setting Checked from code raises AfterCheck with TreeViewAction.Unknown, which
                ' TreeView1_AfterCheck ignores. Restoring the phase therefore does not set
                ' scopeChanged.
                ndPhases.Nodes("Consider all").Checked = True
            Else
                ndPhases.Nodes(selectedPhase.Name).Checked = True
            End If

            TreeView1.ExpandAll()

        Catch ex As Exception
            Autodesk.Revit.UI.TaskDialog.Show(ex.Message, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one node's checkbox through the native tree-view message. A TVITEM with TVIF_STATE,
    ''' the state-image mask and state 0 clears the state image, and that image is what draws the
    ''' checkbox. The managed TreeView has no per-node setting for this.
    ''' </summary>
    Private Sub HideCheckbox(ByVal tvw As TreeView, ByVal node As TreeNode)
        Dim tvi As TVITEM = New TVITEM()
        tvi.hItem = node.Handle
        tvi.mask = TVIF_STATE
        tvi.stateMask = TVIS_STATEIMAGEMASK
        tvi.state = &H0
        SendMessage(tvw.Handle, TVM_SETITEM, IntPtr.Zero, tvi)
    End Sub

    Private Sub TreeView1_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterCheck
        Dim blLinkChanged As Boolean = False
        ' Only mouse and keyboard checks are handled. Checks made from code are ignored, which
        ' also keeps the phase-unchecking loop below from re-entering this handler.
        If e.Action = TreeViewAction.ByKeyboard Or e.Action = TreeViewAction.ByMouse Then
            If e.Node.Checked Then
                ' A node's text is compared with dictionary keys. A checked link node adds its
                ' document to selectedLinkedDocuments.
                For Each kvp In dictLinkedDocuments
                    If e.Node.Text = kvp.Key Then
                        selectedLinkedDocuments.Add(kvp.Value)
                        scopeChanged = True
                        blLinkChanged = True
                    End If
                Next
                ' Phases behave like radio buttons. Checking one stores its value in selectedPhase
                ' ("Consider all" stores Nothing) and unchecks every other phase node.
                For Each phaseKVP In dictPhases
                    If e.Node.Text = phaseKVP.Key Then
                        If phaseKVP.Key = "Consider all" Then
                            selectedPhase = Nothing
                        Else
                            selectedPhase = phaseKVP.Value
                        End If
                        scopeChanged = True

                        'Uncheck the other nodes in treeview from Phases node
                        With TreeView1
                            Dim phasesNode = .Nodes.Item("Phases")
                            For Each node As TreeNode In phasesNode.Nodes
                                If node.Text <> phaseKVP.Key Then
                                    node.Checked = False
                                End If
                            Next
                        End With
                    End If
                Next
            Else
                ' Unchecking a link removes its document. Unchecking a phase only sets
                ' scopeChanged and leaves selectedPhase unchanged.
                For Each kvp In dictLinkedDocuments
                    If e.Node.Text = kvp.Key Then
                        selectedLinkedDocuments.Remove(kvp.Value)
                        scopeChanged = True
                        blLinkChanged = True
                    End If
                Next
                For Each phaseKVP In dictPhases
                    If e.Node.Text = phaseKVP.Key Then
                        scopeChanged = True
                    End If
                Next
            End If
            ' Categories are recollected at once only for link changes. Phase changes are picked
            ' up on the next model-scope refresh through scopeChanged.
            If blLinkChanged Then
                'This model and all link selections have been updated
                CollectCategories()
            End If
        End If
    End Sub

    Public Function PropertyChecked(ByVal tv As TreeView, ByVal attname As String, ByVal propname As String) As Boolean
        Dim blResult As Boolean = False
        Try
            Return blResult
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Parses the whole file at materialsPath as one JSON object. The "countries" object gives its
    ''' values to colCountries and a value-to-key map to dictCountries; for example {"k1":"Name1"}
    ''' stores "Name1" mapped to "k1". The "availablebuildingTypes" array gives names to
    ''' colBuildingTypes and a name-to-id map to dictBuildingTypes. A repeated value or name makes
    ''' Dictionary.Add throw, which stops loading with the collections partly filled and shows the
    ''' error.
    ''' </summary>
    Public Sub ReadCountriesAndBuildingTypes()
        colCountries = New Microsoft.VisualBasic.Collection
        colBuildingTypes = New Microsoft.VisualBasic.Collection
        dictCountries = New Dictionary(Of String, String)
        dictBuildingTypes = New Dictionary(Of String, String)
        Dim jsonOverall As Newtonsoft.Json.Linq.JObject
        Try
            jsonOverall = JObject.Parse(File.ReadAllText(materialsPath))
            Dim jsonCountries As JObject = jsonOverall.Item("countries")
            For Each keyValuePair In jsonCountries
                colCountries.Add(keyValuePair.Value.ToString)
                dictCountries.Add(keyValuePair.Value, keyValuePair.Key)
            Next
            Dim jsonBuildings As JArray = jsonOverall.Item("availablebuildingTypes")
            For Each childToken As JToken In jsonBuildings.Children
                ' jsonOverall is reused to hold each building entry, and each entry needs a "name"
                ' and an "id".
                jsonOverall = childToken
                Dim name As String = jsonOverall("name")
                Dim buildingTypeId As String = jsonOverall("id")
                colBuildingTypes.Add(name)
                dictBuildingTypes.Add(name, buildingTypeId)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ReadCountriesAndBuildingTypes")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a fresh Project from the stored selections and shows it in the grid.
    ''' selectedCountryId and selectedBuildingTypeId are looked up as keys of dictCountries and
    ''' dictBuildingTypes, so each must equal a key that ReadCountriesAndBuildingTypes stored there.
    ''' A missing key throws KeyNotFoundException, and this method has no handler.
    ''' </summary>
    Public Sub PopulateProject()
        ' NoSort shows the properties in declaration order rather than alphabetically.
        PropertyGridProject.PropertySort = PropertySort.NoSort
        ProjectInfo = New Project
        ProjectInfo.Country = selectedCountryId
        ProjectInfo.BuildingType = selectedBuildingTypeId
        selectedCountry = dictCountries.Item(selectedCountryId)
        selectedBuildingType = dictBuildingTypes.Item(selectedBuildingTypeId)
        ProjectInfo.GrossArea = grossArea
        ProjectInfo.BenchmarkName = selectedBenchmarkName

        PropertyGridProject.SelectedObject = ProjectInfo
    End Sub

    ''' <summary>
    ''' Copies every edited Project field back to the shared selections, refreshes the total label
    ''' and the benchmark grade, and saves the values to My.Settings. An unknown country or building
    ''' type throws at the dictionary lookup, which skips everything after it and shows the message.
    ''' </summary>
    Private Sub PropertyGridProject_PropertyValueChanged(ByVal s As System.Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGridProject.PropertyValueChanged
        Dim blBenchmarkChanged As Boolean = False
        Try
            selectedCountryId = ProjectInfo.Country
            selectedBuildingTypeId = ProjectInfo.BuildingType
            selectedCountry = dictCountries.Item(selectedCountryId)
            selectedBuildingType = dictBuildingTypes.Item(selectedBuildingTypeId)
            grossArea = ProjectInfo.GrossArea
            selectedBenchmarkName = ProjectInfo.BenchmarkName

            ' Any edit other than BenchmarkName clears selectedBenchmark. The flag tells
            ' CalculateBenchmark whether the benchmark name itself was the change.
            If e.ChangedItem.PropertyDescriptor.Name = "BenchmarkName" Then
                blBenchmarkChanged = True
            Else
                selectedBenchmark = Nothing
            End If

            ' Intensity is total divided by grossArea in thousands. For example, total 500 and
            ' grossArea 10000 give 500 / 10 = 50, shown as "50 kg CO₂e/m²" above "500 ton CO₂e".
            tslTotal.Text = Math.Round(total / (grossArea / 1000), 2).ToString & " kg CO₂e/m²" & vbNewLine & Math.Round(total, 0).ToString & " ton CO₂e"

            Dim BM As New BenchmarkManager
            ' Grades "A" to "G" select images 0 to 6 of ImageList1, and any other result selects
            ' image 7.
            Select Case BM.CalculateBenchmark(Benchmarks, blBenchmarkChanged)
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
            ' Turning scaling off shows the grade icon at its own size.
            tsbBenchmark.ImageScaling = ToolStripItemImageScaling.None

            ' Reassigning SelectedObject makes the grid read ProjectInfo again.
            PropertyGridProject.SelectedObject = ProjectInfo
            My.Settings.country = selectedCountryId
            My.Settings.buildingtype = selectedBuildingTypeId
            My.Settings.grossarea = grossArea
            My.Settings.benchmark = selectedBenchmarkName
            ' Saving keeps the four choices for the next session, where PopulateProject can start
            ' from them.
            My.Settings.Save()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "PropertyValueChanged")
        End Try
    End Sub

End Class
