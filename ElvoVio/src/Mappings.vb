' Lets the user pick a resource for the current material from a Syncfusion combo box whose list
' stays open and narrows as they type. The text handler stores the query and its words, and
' FilterItem reads them whenever the list is refreshed. bClose gates the drop-down so that it
' closes only after a selection or after the form loses focus. A selection copies the resource
' into curMaterialInfo, records a user mapping for it if none exists, sets the scope and cache
' flags and closes the form.
Imports System.ComponentModel
Imports Syncfusion.Data
Imports Syncfusion.WinForms.ListView.Enums

Public Class Mappings

    ''' <summary>
    ''' Set just before each deliberate HideDropDown, and reset by the closing handler, so every
    ''' other attempt to close the list is cancelled.
    ''' </summary>
    Private bClose As Boolean
    Private bLoaded As Boolean
    Dim queryString As String = ""
    ''' <summary>
    ''' Assigned only by the text handler, so FilterItem must check queryString for blank before it
    ''' reads this array.
    ''' </summary>
    Dim splitted As String()

    Private Sub Mappings_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            bClose = False
            bLoaded = False
            With cbResources
                .Font = New Font("Segoe UI", 9.0!)
                .DataSource = ResourceCollection
                .DisplayMember = "ResourceItem"
                .ValueMember = "ResourceId"
                .DropDownStyle = DropDownStyle.DropDown
                .AllowDropDownResize = False
                .MaxDropDownItems = 20
                .AutoCompleteMode = AutoCompleteMode.None
                ' Opens the list immediately, so the form acts as a picker as soon as it appears.
                .ShowDropDown()
            End With
            cbResources.DropDownListView.View.Filter = AddressOf FilterItem
            ' With a blank query the filter accepts every item, so there is nothing to refresh.
            If (queryString.Trim() <> "") Then
                cbResources.DropDownListView.View.RefreshFilter()
            End If
            ' Hooked to the inner TextBox, so each keystroke updates the query and filters the
            ' list again.
            AddHandler cbResources.TextBox.TextChanged, AddressOf cbResources_TextChanged
            bLoaded = True
        Catch ex As Exception
            ' If setup fails, the list is hidden but the form stays open.
            cbResources.HideDropDown()
        End Try

    End Sub
    Private Sub cbResources_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        queryString = DirectCast(sender, TextBox).Text
        ' Split() with no arguments breaks on whitespace, and repeated spaces give empty entries
        ' that match every item. For example, "steel  beam" gives "steel", "", "beam", which is
        ' three words.
        splitted = queryString.Split
        cbResources.DropDownListView.View.RefreshFilter()
    End Sub

    ''' <summary>
    ''' Keeps an item only when every query word appears in its ResourceItem, ignoring case. Cases 1
    ''' to 5 write out the same test that Case Else applies with All. For example, "conc 30" keeps
    ''' "Concrete C30/37".
    ''' </summary>
    Public Function FilterItem(ByVal data As Object) As Boolean
        If queryString.Trim() = "" Then
            Return True
        End If
        Dim info_resource As ResourceInfo = TryCast(data, ResourceInfo)
        Select Case (splitted.Length())
            Case 1
                If info_resource.ResourceItem.ToLower().Contains(splitted(0).ToLower()) Then
                    Return True
                End If
            Case 2
                If info_resource.ResourceItem.ToLower().Contains(splitted(0).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(1).ToLower()) Then
                    Return True
                End If
            Case 3
                If info_resource.ResourceItem.ToLower().Contains(splitted(0).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(1).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(2).ToLower()) Then
                    Return True
                End If
            Case 4
                If info_resource.ResourceItem.ToLower().Contains(splitted(0).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(1).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(2).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(3).ToLower()) Then
                    Return True
                End If
            Case 5
                If info_resource.ResourceItem.ToLower().Contains(splitted(0).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(1).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(2).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(3).ToLower()) AndAlso info_resource.ResourceItem.ToLower().Contains(splitted(4).ToLower()) Then
                    Return True
                End If
            Case Else
                If splitted.All(Function(word) info_resource.ResourceItem.ToLower().Contains(word.ToLower())) Then
                    Return True
                End If
        End Select
        Return False
    End Function

    Private Sub cbResources_DropDownClosing(sender As Object, e As Syncfusion.WinForms.ListView.Events.DropDownClosingEventArgs) Handles cbResources.DropDownClosing
        If Not bClose Then
            ' Cancelling here keeps the list open while the user types or clicks in the text box.
            e.Cancel = True
        End If
        bClose = False
    End Sub

    Private Sub cbResources_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbResources.SelectedIndexChanged
        Try

            ' Must be set before HideDropDown, otherwise the closing handler would cancel the
            ' close.
            bClose = True
            Dim curResource As ResourceInfo = cbResources.SelectedItem
            curMaterialInfo.ResourceId = curResource.ResourceId
            curMaterialInfo.MappedMaterial = curResource.ResourceItem
            ' A mapping is matched on six fields and not on ResourceId, so if one already exists
            ' it keeps its earlier resource and no second mapping is added.
            Dim existingMapping As UserMapping = userMappings.FirstOrDefault(
                Function(p) p.Category = curMaterialInfo.Category AndAlso p.Class = curMaterialInfo.Class _
                    AndAlso p.Name = curMaterialInfo.Name AndAlso p.Type = curMaterialInfo.Type _
                    AndAlso p.Unit = curMaterialInfo.Unit AndAlso p.Thickness = curMaterialInfo.Thickness)
            If existingMapping Is Nothing Then
                userMappings.Add(New UserMapping(curMaterialInfo.Category, curMaterialInfo.Class, curMaterialInfo.Name, curMaterialInfo.Type, curMaterialInfo.Unit, curMaterialInfo.Thickness,
                                                 curMaterialInfo.ResourceId, curMaterialInfo.MappedMaterial))
            End If
            ' Both flags are set only after a successful selection; the failure path closes the
            ' form without touching them.
            scopeChanged = True
            bypassCache = True
            cbResources.HideDropDown()
            Me.Close()
        Catch ex As Exception
            bClose = True
            cbResources.HideDropDown()
            Me.Close()
        End Try
    End Sub

    Private Sub Mappings_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        Try

            ' Losing focus dismisses the picker without changing the material, and bClose lets the
            ' list close.
            bClose = True
            cbResources.HideDropDown()
            Me.Close()
        Catch ex As Exception
            bClose = True
            cbResources.HideDropDown()
            Me.Close()
        End Try
    End Sub
End Class
