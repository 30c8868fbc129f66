' Reads parameter names and values from a Revit element or material into a name-to-text
' dictionary. As a side effect it fills the shared unitCostValue and userClassificationValue from
' whichever parameter the configured unitCostField and userClassificationField name.
' GetElementParameters and GetRevitParameters walk the element's ordered parameter list.
' GetMaterialParameters and GetRevitParameters2 use a fixed set of material labels, which must be
' spelled the same in both. The Get…Parameters functions reset the two shared values first, so
' those values describe the last element or material read, while the GetRevitParameters subs add
' names to shared lists that grow across calls.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports System.Reflection
Module ModParameters

    ' Get all parameter information of selected element or category
    Public Function GetElementParameters(ByVal e As Element) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)
        ' Reset before the scan so that a parameter missing on this element leaves 0 and an empty
        ' string, not the values left from the previous element.
        ModPublic.unitCostValue = 0
        ModPublic.userClassificationValue = ""
        Try
            Dim oParams As IList(Of Parameter)
            oParams = e.GetOrderedParameters()
            For Each oParam As Parameter In oParams
                ' Keyed by definition name; when two parameters share a name, the first in
                ' GetOrderedParameters order is kept and later ones are ignored here.
                If Not dict.ContainsKey(oParam.Definition.Name) Then dict.Add(oParam.Definition.Name, oParam.AsValueString())
                If oParam.Definition.Name = unitCostField Then
                    ' Cost is taken only from a Double-storage parameter and kept as the raw
                    ' AsDouble number, not the formatted text stored in the dictionary; a text or
                    ' integer parameter of that name leaves 0.
                    If oParam.StorageType = StorageType.Double Then unitCostValue = oParam.AsDouble()
                End If
                ' Unlike the dictionary, this assignment runs for every parameter with the
                ' matching name, so with duplicate names the last one wins.
                If oParam.Definition.Name = userClassificationField Then userClassificationValue = oParam.AsValueString()
            Next
            GetElementParameters = dict
        Catch ex As Exception
            ' Any exception ends the scan early and returns the entries collected so far; the two
            ' shared values keep whatever was set before the failure.
            GetElementParameters = dict
        End Try
    End Function

    'Get all parameter information of selected material
    Public Function GetMaterialParameters(ByVal mat As Material) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)
        ModPublic.unitCostValue = 0
        ModPublic.userClassificationValue = ""
        Try
            ' Each block adds one fixed label, and the labels are distinct, so Add cannot meet a
            ' duplicate key. A cost field that names a text label sets the cost to 0, and only
            ' Material Cost yields a number.
            If mat.Name IsNot Nothing Then
                dict.Add("Material Name", mat.Name)
                If unitCostField = "Material Name" Then unitCostValue = 0
                If userClassificationField = "Material Name" Then userClassificationValue = mat.Name
            End If
            If mat.MaterialClass IsNot Nothing Then
                dict.Add("Material Class", mat.MaterialClass)
                If unitCostField = "Material Class" Then unitCostValue = 0
                If userClassificationField = "Material Class" Then userClassificationValue = mat.MaterialClass
            End If
            ' The built-in parameter is looked up again for each use; when the material lacks it,
            ' the lookup returns Nothing and the label is skipped.
            If mat.Parameter(BuiltInParameter.ALL_MODEL_DESCRIPTION) IsNot Nothing Then
                dict.Add("Material Description", mat.Parameter(BuiltInParameter.ALL_MODEL_DESCRIPTION).AsString)
                If unitCostField = "Material Description" Then unitCostValue = 0
                If userClassificationField = "Material Description" Then userClassificationValue = mat.Parameter(BuiltInParameter.ALL_MODEL_DESCRIPTION).AsString
            End If
            If mat.Parameter(BuiltInParameter.ALL_MODEL_MODEL) IsNot Nothing Then
                dict.Add("Material Model", mat.Parameter(BuiltInParameter.ALL_MODEL_MODEL).AsString)
                If unitCostField = "Material Model" Then unitCostValue = 0
                If userClassificationField = "Material Model" Then userClassificationValue = mat.Parameter(BuiltInParameter.ALL_MODEL_MODEL).AsString
            End If
            If mat.Parameter(BuiltInParameter.ALL_MODEL_MANUFACTURER) IsNot Nothing Then
                dict.Add("Material Manufacturer", mat.Parameter(BuiltInParameter.ALL_MODEL_MANUFACTURER).AsString)
                If unitCostField = "Material Manufacturer" Then unitCostValue = 0
                If userClassificationField = "Material Manufacturer" Then userClassificationValue = mat.Parameter(BuiltInParameter.ALL_MODEL_MANUFACTURER).AsString
            End If
            If mat.Parameter(BuiltInParameter.ALL_MODEL_COST) IsNot Nothing Then
                dict.Add("Material Cost", mat.Parameter(BuiltInParameter.ALL_MODEL_COST).AsValueString)
                ' AsDouble gives the stored number used for calculation, whereas the dictionary
                ' holds the formatted text of the same value.
                If unitCostField = "Material Cost" Then unitCostValue = mat.Parameter(BuiltInParameter.ALL_MODEL_COST).AsDouble
                If userClassificationField = "Material Cost" Then userClassificationValue = mat.Parameter(BuiltInParameter.ALL_MODEL_COST).AsValueString
            End If
            If mat.Parameter(BuiltInParameter.ALL_MODEL_TYPE_COMMENTS) IsNot Nothing Then
                dict.Add("Material Comments", mat.Parameter(BuiltInParameter.ALL_MODEL_TYPE_COMMENTS).AsValueString)
                If unitCostField = "Material Comments" Then unitCostValue = 0
                If userClassificationField = "Material Comments" Then userClassificationValue = mat.Parameter(BuiltInParameter.ALL_MODEL_TYPE_COMMENTS).AsValueString
            End If
            If mat.Parameter(BuiltInParameter.ALL_MODEL_URL) IsNot Nothing Then
                dict.Add("Material URL", mat.Parameter(BuiltInParameter.ALL_MODEL_URL).AsString)
                If unitCostField = "Material URL" Then unitCostValue = 0
                If userClassificationField = "Material URL" Then userClassificationValue = mat.Parameter(BuiltInParameter.ALL_MODEL_URL).AsString
            End If
            Return dict
        Catch ex As Exception
            Return dict
        End Try
    End Function

    Public Sub GetRevitParameters(e As Element)
        Try
            Dim oParams As IList(Of Parameter)
            ' Names are appended to the shared revitParameters list without clearing it, so calls
            ' for several elements build the union of their parameter names in first-seen order.
            ' The list must already exist; otherwise the exception is swallowed and nothing is
            ' added.
            oParams = e.GetOrderedParameters()
            For Each oParam As Parameter In oParams
                If Not revitParameters.Contains(oParam.Definition.Name) Then revitParameters.Add(oParam.Definition.Name)
            Next
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Public Sub GetRevitParameters2()
        Try
            ' Adds the same eight labels that GetMaterialParameters can produce and skips any
            ' already present, so repeated calls leave a single copy of each.
            If Not revitParameters2.Contains("Material Name") Then revitParameters2.Add("Material Name")
            If Not revitParameters2.Contains("Material Class") Then revitParameters2.Add("Material Class")
            If Not revitParameters2.Contains("Material Description") Then revitParameters2.Add("Material Description")
            If Not revitParameters2.Contains("Material Manufacturer") Then revitParameters2.Add("Material Manufacturer")
            If Not revitParameters2.Contains("Material Model") Then revitParameters2.Add("Material Model")
            If Not revitParameters2.Contains("Material Cost") Then revitParameters2.Add("Material Cost")
            If Not revitParameters2.Contains("Material Comments") Then revitParameters2.Add("Material Comments")
            If Not revitParameters2.Contains("Material URL") Then revitParameters2.Add("Material URL")

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

End Module
