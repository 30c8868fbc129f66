' Moves option values between the control's fields, a property grid and the saved application
' settings. It also manages two drag-and-drop lists of extra parameter names and loads a JSON
' resource file into lookup combo boxes and a resource collection. PopulateSettings copies the
' fields into a new Settings object shown in the grid. Each grid edit copies everything back,
' saves My.Settings, updates grid columns and, depending on the property changed, rebuilds the
' category tree. ReadResources fills mapto, which both settings methods search to turn the chosen
' database name into MaptoFilter.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rebuilds the grid's Settings object from the current fields each time, so the grid always
    ''' starts from field values rather than from earlier grid edits.
    ''' </summary>
    Public Sub PopulateSettings()

        ' An empty or blank domain becomes "European data" before it is shown or used to look up a
        ' filter key.
        If domain.Trim = "" Then domain = "European data"
        PropertyGridSettings.PropertySort = PropertySort.Categorized
        SettingsInfo = New Settings

        SettingsInfo.Composite = compositeObjects
        SettingsInfo.Units = selectedUnits

        SettingsInfo.Ignore2d = ignore2d

        SettingsInfo.LibraryUpdated = libraryUpdated

        SettingsInfo.ShowFamilies = showfamilies
        SettingsInfo.ShowTypes = showtypes
        SettingsInfo.ShowStruct = showstruct
        SettingsInfo.ShowUser = showuser

        SettingsInfo.UnitCost = unitCostField
        SettingsInfo.UserClassification = userClassificationField

        SettingsInfo.LcaDatabase = domain
        If domain.Trim = "" Then domain = mapto.FirstOrDefault.Value

        ' Each mapto entry whose Value equals domain sets MaptoFilter to its Key and runs
        ' ApplyFilter(True). With several matches the last key wins; with none, MaptoFilter keeps
        ' its old value and no filter runs.
        For Each item In mapto
            If item.Value = domain Then
                MaptoFilter = item.Key
                ApplyFilter(True)
            End If
        Next

        ' Adding each enabled flag builds the combined Scope value; for example, Building plus
        ' Plumbing stores their two values summed. This matches a bitwise Or only while each
        ' member is a single distinct bit and each is added once, as here.
        Dim selected = 0
        If scopeBuilding Then selected += Settings.ScopeFlags.Building
        If scopeMechanical Then selected += Settings.ScopeFlags.Mechanical
        If scopePiping Then selected += Settings.ScopeFlags.Plumbing
        If scopeElectrical Then selected += Settings.ScopeFlags.Electrical
        If scopeExternal Then selected += Settings.ScopeFlags.ExternalAreas

        SettingsInfo.Scope = selected

        PropertyGridSettings.SelectedObject = SettingsInfo
    End Sub

    ''' <summary>
    ''' Runs after every grid edit in a fixed order: copy the values back into the fields, reapply
    ''' the domain filter, rebuild the scope booleans, persist, set column visibility, then react to
    ''' the specific property that changed.
    ''' </summary>
    Private Sub PropertyGridSettings_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PropertyGridSettings.PropertyValueChanged

        compositeObjects = SettingsInfo.Composite
        selectedUnits = SettingsInfo.Units

        ignore2d = SettingsInfo.Ignore2d

        libraryUpdated = SettingsInfo.LibraryUpdated

        showfamilies = SettingsInfo.ShowFamilies
        showtypes = SettingsInfo.ShowTypes
        showstruct = SettingsInfo.ShowStruct
        showuser = SettingsInfo.ShowUser

        unitCostField = SettingsInfo.UnitCost
        userClassificationField = SettingsInfo.UserClassification
        domain = SettingsInfo.LcaDatabase

        For Each item In mapto
            If item.Value = domain Then
                MaptoFilter = item.Key
                ApplyFilter(True)
            End If
        Next

        ' Scope flags are recovered from the enum's name text, not from bits, so each word checked
        ' below must appear in the Settings.ScopeFlags member names. "Plumbing" sets scopePiping.
        Dim ScopeCheck = SettingsInfo.Scope.ToString
        ' All five are cleared first, so a flag removed in the grid is also turned off here rather
        ' than kept from before.
        scopeBuilding = False
        scopeMechanical = False
        scopePiping = False
        scopeElectrical = False
        scopeExternal = False
        If ScopeCheck.Contains("Building") Then scopeBuilding = True
        If ScopeCheck.Contains("Mechanical") Then scopeMechanical = True
        If ScopeCheck.Contains("Plumbing") Then scopePiping = True
        If ScopeCheck.Contains("Electrical") Then scopeElectrical = True
        If ScopeCheck.Contains("ExternalAreas") Then scopeExternal = True

        ' allObjects is saved as it already stands; the grid does not change it in this handler.
        My.Settings.compositeobjects = compositeObjects
        My.Settings.allobjects = allObjects
        My.Settings.units = selectedUnits

        My.Settings.ignore2d = ignore2d

        My.Settings.libraryupdated = libraryUpdated

        My.Settings.showfamilies = showfamilies
        My.Settings.showtypes = showtypes
        My.Settings.showstruct = showstruct
        My.Settings.showuser = showuser

        My.Settings.unitcostfield = unitCostField
        My.Settings.userclassificationfield = userClassificationField

        My.Settings.scopeBuilding = scopeBuilding
        My.Settings.scopeMechanical = scopeMechanical
        My.Settings.scopePiping = scopePiping
        My.Settings.scopeElectrical = scopeElectrical
        My.Settings.scopeExternal = scopeExternal
        My.Settings.domain = domain
        ' Settings are written to storage on every single edit, not only when the control closes.
        My.Settings.Save()

        ' These keys must match columns defined in each grid; only the first grid shows the
        ' structural material and user classification columns.
        SfDataGrid2.Columns("Family").Visible = showfamilies
        SfDataGrid2.Columns("Type").Visible = showtypes
        SfDataGrid2.Columns("StructuralMaterial").Visible = showstruct
        SfDataGrid2.Columns("UserClassification").Visible = showuser

        SfDataGrid3.Columns("Family").Visible = showfamilies
        SfDataGrid3.Columns("Type").Visible = showtypes

        ' scopeChanged is cleared by display-only or library changes and Composite. It is set by
        ' Ignore2d, a real scope change and any property not listed, such as Units, UnitCost,
        ' UserClassification or LcaDatabase.
        Select Case e.ChangedItem.PropertyDescriptor.Name
            Case "ShowFamilies"
                scopeChanged = False
            Case "ShowTypes"
                scopeChanged = False
            Case "ShowStruct"
                scopeChanged = False
            Case "ShowUser"
                scopeChanged = False
            Case "Scope"
                ' The old and new Scope values are compared as text, so choosing the same flag set
                ' again rebuilds nothing.
                If e.OldValue.ToString = ScopeCheck Then
                    'do nothing
                Else
                    ' The flags are set before the tree is rebuilt so PopulateTreeview and
                    ' SelectCategories see them. The message box follows, after the categories
                    ' have already been reselected.
                    bypassIni = True
                    scopeChanged = True
                    PopulateTreeview()
                    SelectCategories()
                    MessageBox.Show("Update Categories to match your changes", "Scope of model", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Case "Composite"
                scopeChanged = False
                ' Receives the new Composite value just copied into compositeObjects.
                ChangeCategoriesComposite(compositeObjects)
            Case "Ignore2d"
                scopeChanged = True
            Case "LibraryUpdated"
                scopeChanged = False
            Case Else
                scopeChanged = True
        End Select

    End Sub

    Private Sub PropertyGridSettings_Validating(sender As Object, e As CancelEventArgs) Handles PropertyGridSettings.Validating
    End Sub

    ''' <summary>
    ''' Fills lbRevit with every available parameter and lbAdditional with the saved choices in
    ''' revitFields. additionalFields is only created if missing; UpdateAdditionalFields rebuilds
    ''' it. Any exception is shown in a message box rather than passed to the caller.
    ''' </summary>
    Public Sub PopulateParameters()
        Try
            If additionalFields Is Nothing Then additionalFields = New List(Of String)
            lbRevit.Items.Clear()
            lbAdditional.Items.Clear()
            lbAdditional.AllowDrop = True
            For Each rp As String In revitParameters
                lbRevit.Items.Add(rp)
            Next
            lbRevit.Refresh()
            ' A missing or empty saved list leaves lbAdditional empty.
            If revitFields IsNot Nothing Then
                If revitFields.Count > 0 Then
                    For Each item As String In revitFields
                        lbAdditional.Items.Add(item)
                    Next
                    lbAdditional.Refresh()
                End If
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "PopulateParameters")
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as PopulateParameters for the second pair of lists, using the revitParameters2
    ''' and revitFields2 sources.
    ''' </summary>
    Public Sub PopulateParameters2()
        Try
            If additionalFields2 Is Nothing Then additionalFields2 = New List(Of String)
            lbRevit2.Items.Clear()
            lbAdditional2.Items.Clear()
            lbAdditional2.AllowDrop = True
            For Each rp As String In revitParameters2
                lbRevit2.Items.Add(rp)
            Next
            lbRevit2.Refresh()
            If revitFields2 IsNot Nothing Then
                If revitFields2.Count > 0 Then
                    For Each item As String In revitFields2
                        lbAdditional2.Items.Add(item)
                    Next
                    lbAdditional2.Refresh()
                End If
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "PopulateMaterialParameters")
        End Try

    End Sub

    Private Sub lbRevit_MouseDown(sender As Object, e As MouseEventArgs) Handles lbRevit.MouseDown
        ' An empty list, and a press below the last item (index -1), start no drag.
        If lbRevit.Items.Count = 0 Then Exit Sub
        Dim index As Integer = lbRevit.IndexFromPoint(e.X, e.Y)
        If index < 0 Then Exit Sub
        Dim str As String = lbRevit.Items(index).ToString
        ' The drag starts from the control with a copy of the item's text, so the source list
        ' keeps the item.
        DoDragDrop(str, DragDropEffects.Copy)
    End Sub
    ''' <summary>
    ''' Same drag start as lbRevit, for the second source list.
    ''' </summary>
    Private Sub lbRevit2_MouseDown(sender As Object, e As MouseEventArgs) Handles lbRevit2.MouseDown
        If lbRevit2.Items.Count = 0 Then Exit Sub
        Dim index As Integer = lbRevit2.IndexFromPoint(e.X, e.Y)
        If index < 0 Then Exit Sub
        Dim str As String = lbRevit2.Items(index).ToString
        DoDragDrop(str, DragDropEffects.Copy)
    End Sub

    Private Sub lbAdditional_DragEnter(sender As Object, e As DragEventArgs) Handles lbAdditional.DragEnter
        ' Only text, a parameter name, can be dropped.
        If e.Data.GetDataPresent(DataFormats.StringFormat) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub lbAdditional_DragDrop(sender As Object, e As DragEventArgs) Handles lbAdditional.DragDrop
        ' Names are added without a duplicate check, so dropping one name twice stores it twice.
        Dim str As String = CType(e.Data.GetData(DataFormats.StringFormat), String)
        lbAdditional.Items.Add(str)
        UpdateAdditionalFields()
    End Sub

    Private Sub lbAdditional_DoubleClick(sender As Object, e As EventArgs) Handles lbAdditional.DoubleClick
        Try
            If lbAdditional.Items.Count = 0 Then Exit Sub
            ' With nothing selected, SelectedIndex is -1 and RemoveAt throws. The empty Catch then
            ' leaves the list and the saved fields unchanged.
            Dim Index As Integer = lbAdditional.SelectedIndex
            lbAdditional.Items.RemoveAt(Index)
            UpdateAdditionalFields()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Accepts only text drops, as for the first list.
    ''' </summary>
    Private Sub lbAdditional2_DragEnter(sender As Object, e As DragEventArgs) Handles lbAdditional2.DragEnter
        If e.Data.GetDataPresent(DataFormats.StringFormat) Then e.Effect = DragDropEffects.Copy
    End Sub

    ''' <summary>
    ''' Adds the dropped name without a duplicate check and saves the updated list.
    ''' </summary>
    Private Sub lbAdditional2_DragDrop(sender As Object, e As DragEventArgs) Handles lbAdditional2.DragDrop
        Dim str As String = CType(e.Data.GetData(DataFormats.StringFormat), String)
        lbAdditional2.Items.Add(str)
        UpdateAdditionalFields2()
    End Sub

    Private Sub lbAdditional2_DoubleClick(sender As Object, e As EventArgs) Handles lbAdditional2.DoubleClick
        Try
            If lbAdditional2.Items.Count = 0 Then Exit Sub
            ' With no selection, RemoveAt throws and the empty Catch leaves the list and saved
            ' fields as they were.
            Dim Index As Integer = lbAdditional2.SelectedIndex
            lbAdditional2.Items.RemoveAt(Index)
            UpdateAdditionalFields2()
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds both lists from scratch in list box order and saves them. For example, items A then
    ''' B give additionalFields {A, B}, and the same order is persisted as revitfields.
    ''' </summary>
    Public Sub UpdateAdditionalFields()
        additionalFields = New List(Of String)
        revitFields = New Specialized.StringCollection
        For Each str As Object In lbAdditional.Items
            additionalFields.Add(str.ToString)
            revitFields.Add(str.ToString)
        Next
        My.Settings.revitfields = revitFields
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Same rebuild and save as UpdateAdditionalFields, for the second list box.
    ''' </summary>
    Public Sub UpdateAdditionalFields2()
        additionalFields2 = New List(Of String)
        revitFields2 = New Specialized.StringCollection
        For Each str As Object In lbAdditional2.Items
            additionalFields2.Add(str.ToString)
            revitFields2.Add(str.ToString)
        Next
        My.Settings.revitfields2 = revitFields2
        My.Settings.Save()
    End Sub
    Public Sub ReadResources()
        ' The collection is replaced up front, so a failure later in this method leaves it partly
        ' filled.
        ResourceCollection = New ObjectModel.ObservableCollection(Of ResourceInfo)
        Dim myDeserializedObject As JObject
        ' The file is read and parsed outside the Try, so a missing file or invalid JSON reaches
        ' the caller instead of the message box.
        myDeserializedObject = JObject.Parse(IO.File.ReadAllText(materialsPath))
        Try
            'Fill up domain list
            Dim domainObject As JObject = myDeserializedObject("exportedDataDomains")
            ' mapto is appended to and never cleared here, so a second call adds every domain
            ' again.
            For Each item In domainObject
                Dim key As String = item.Key
                Dim value = item.Value.ToString
                mapto.Add(New ResourceDomains(key, value))
            Next
            With cbEpd
                .AutoCompleteMode = AutoCompleteMode.Suggest
                .DropDownStyle = Syncfusion.WinForms.ListView.Enums.DropDownStyle.DropDown

                'resourceEpds
                Dim epdList As New List(Of ResourceEpds)
                ' The blank first entry lets the combo box show no selection.
                epdList.Add(New ResourceEpds("", ""))
                Dim epdPrograms As JObject = myDeserializedObject("epdPrograms")
                For Each item In epdPrograms
                    Dim key As String = item.Key
                    Dim value = item.Value.ToString
                    epdList.Add(New ResourceEpds(key, value))
                Next

                cbEpd.DataSource = epdList
                cbEpd.DisplayMember = "Value"
                cbEpd.ValueMember = "Key"
                cbEpd.MaxDropDownItems = 20
                ' AddHandler runs on every call, so calling ReadResources again attaches the same
                ' handler once more.
                AddHandler cbEpd.TextBox.TextChanged, AddressOf cbEpd_TextChanged
            End With


            'standard materials
            With cbMaterial
                .AutoCompleteMode = AutoCompleteMode.Suggest
                .DropDownStyle = Syncfusion.WinForms.ListView.Enums.DropDownStyle.DropDown
                Dim materialList As New List(Of ResourceMaterials)
                materialList.Add(New ResourceMaterials("", ""))
                Dim resourceSubTypes As JObject = myDeserializedObject("resourceSubTypes")
                For Each item In resourceSubTypes
                    Dim key As String = item.Key
                    Dim value = item.Value.ToString
                    materialList.Add(New ResourceMaterials(key, value))
                Next
                cbMaterial.DataSource = materialList
                cbMaterial.DisplayMember = "Value"
                cbMaterial.ValueMember = "Key"
                cbMaterial.MaxDropDownItems = 20
                AddHandler cbMaterial.TextBox.TextChanged, AddressOf cbMaterial_TextChanged
            End With

            With cbCountries
                .ComboBoxMode = Syncfusion.WinForms.ListView.Enums.ComboBoxMode.MultiSelection
                Dim countries As New List(Of ResourceCountries)
                Dim countryObject As JObject = myDeserializedObject("countries")
                For Each item In countryObject
                    Dim key As String = item.Key
                    Dim value = item.Value.ToString
                    ' The LOCAL key is left out of the country choices. This multi-select list has
                    ' no blank entry.
                    If key.Trim <> "LOCAL" Then
                        countries.Add(New ResourceCountries(key, value))
                    End If
                Next
                cbCountries.DataSource = countries
                cbCountries.DisplayMember = "Value"
                cbCountries.ValueMember = "Key"
                cbCountries.MaxDropDownItems = 20
            End With


            'environment
            With cbEnvironment
                .AutoCompleteMode = AutoCompleteMode.Suggest
                .DropDownStyle = Syncfusion.WinForms.ListView.Enums.DropDownStyle.DropDown

                Dim environmentList As New List(Of ResourceEnvironment)
                environmentList.Add(New ResourceEnvironment("", ""))
                Dim environmentDataSourceTypes As JObject = myDeserializedObject("environmentDataSourceTypes")
                For Each item In environmentDataSourceTypes
                    Dim key As String = item.Key
                    Dim value = item.Value.ToString
                    environmentList.Add(New ResourceEnvironment(key, value))
                Next

                cbEnvironment.DataSource = environmentList
                cbEnvironment.DisplayMember = "Value"
                cbEnvironment.ValueMember = "Key"

                AddHandler cbEnvironment.TextBox.TextChanged, AddressOf cbEnvironment_TextChanged
            End With


            ' Each resource must have a dataProperties array and an areas property. If one is
            ' missing, an exception ends the loop, and the resources already added stay in
            ' ResourceCollection.
            Dim resources As JArray = myDeserializedObject("resources")
            'walk through the resources
            For Each itm In resources.Children
                Dim resid As String = itm("_id")
                Dim staticFullName As String = itm("staticFullName")
                Dim dataProperties As JArray = itm("dataProperties")
                Dim sDataProperties As New List(Of String)
                For Each dp In dataProperties.Children
                    sDataProperties.Add(dp)
                Next

                Dim resourceEpd As String = itm("epdProgram")
                Dim resourceSubType As String = itm("resourceSubType")
                Dim countries As New List(Of String)
                ' Only an array value is read for countries; any other token type leaves the list
                ' empty.
                If itm("areas").Type = JTokenType.Array Then
                    Dim c = DirectCast(itm("areas"), JArray)
                    For Each country In c.Children
                        countries.Add(country)
                    Next
                End If

                Dim sEnvironment As String = itm("environmentDataSourceType")

                'multi type
                Dim sMultiPart As Boolean = False
                ' isMultiPart is optional and defaults to False when absent.
                If itm("isMultiPart") IsNot Nothing Then sMultiPart = itm("isMultiPart")

                ResourceCollection.Add(New ResourceInfo(resid, staticFullName, sDataProperties, resourceEpd, resourceSubType, countries, sEnvironment, sMultiPart))

            Next
            ' Runs only if every resource was read. allResourceCollection keeps the unsorted
            ' collection in file order. The next line makes a separate collection sorted by
            ' ResourceItem, so later changes to one do not reach the other.
            allResourceCollection = ResourceCollection
            'sort it
            ResourceCollection = New ObjectModel.ObservableCollection(Of ResourceInfo)(ResourceCollection.OrderBy(Function(n) n.ResourceItem))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ReadResources")
        End Try

    End Sub

    Private Sub tsbApplyFilter_Click(sender As Object, e As EventArgs) Handles tsbApplyFilter.Click
        ' Reruns the same filter call that follows a change of database in the settings.
        ApplyFilter(True)
    End Sub

End Class
