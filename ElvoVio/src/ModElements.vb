' Reads the current selection and element parameters into shared fields that other parts of the
' add-in read. GetElement fills the name, class, category, family, type, material list and layer
' thickness of the first selected element. For layers it calls GetCompoundStructure, and for
' elements that are not family instances it calls ModSystemMaterials.GetSystemFamily. A curtain
' wall is described by its first panel and its first mullion instead. AllParameters fills
' collParameters and ParameterList for a given element id, ClearSelection empties the selection,
' and GetAllElementsUsingType returns a collector of instances of one type.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports NPOI.SS.Formula
Imports System.Reflection
Imports System.Security.Cryptography
Imports Autodesk.Revit.UI.Selection
Imports System.ComponentModel

Module ModElements

    ''' <summary>
    ''' Reads the first selected element into module fields. The mullion fields and the material
    ''' list are reset first, so an empty or failed read never keeps values from an earlier element.
    ''' </summary>
    Friend Sub GetElement(uidoc As UIDocument, doc As Document)

        selectedElementMaterials = New List(Of String)
        selectedMullionCategory = ""
        selectedMullionClass = ""
        selectedMullionName = ""

        Try

            ' This returns after the reset above, so the other selected-element fields keep
            ' whatever values they had before.
            If doc Is Nothing Then Return

            Dim m As Material
            Dim elements = uidoc.Selection.GetElementIds()

            If elements Is Nothing OrElse elements.Count = 0 Then
                selectedElement = Nothing
                Return
            End If

            'Get Unique ID and Id
            ' Only the first selected id is used. Any further selected elements are ignored.
            selectedElementId = elements(0).IntegerValue.ToString
            ElementId = elements(0)
            selectedElement = doc.GetElement(ElementId)

            'Get Materials
            For Each materialId As ElementId In selectedElement.GetMaterialIds(False)
                ' GetMaterialIds(False) leaves out paint materials, and names are added in the
                ' order returned; panel and mullion materials appended later are not checked for
                ' duplicates.
                m = TryCast(doc.GetElement(materialId), Material)
                selectedElementMaterials.Add(m.Name)
            Next

            'GetCategory
            selectedElementCategory = selectedElement.Category.Name
            ' This value is a placeholder only: the family field is set again further down before
            ' the Sub ends normally.
            selectedElementFamily = selectedElement.Category.Name
            selectedElementClass = selectedElement.GetType().Name
            selectedElementName = selectedElement.Name

            ' Walls are renamed after their type mark, as the take-off groups them, such as "EW
            ' Walls". A blank mark gives "Unclassified Walls".
            If selectedElementCategory = "Walls" Then

                'GET UNCLASSIFIED
                Dim elementType As ElementType = TryCast(doc.GetElement(selectedElement.GetTypeId()), ElementType)
                ' The type mark is read from the element's type, not the instance, so every wall
                ' of one type falls into the same group.
                Dim typeMark As Parameter = elementType.Parameter(BuiltInParameter.ALL_MODEL_TYPE_MARK)

                If String.IsNullOrEmpty(typeMark.AsValueString) Then
                    selectedElementCategory = "Unclassified Walls"
                Else
                    selectedElementCategory = typeMark.AsValueString & " Walls"
                End If
            End If

            'GET FAMILY / TYPE
            selectedElementFamily = "System"
            selectedElementType = ""
            Dim fi = TryCast(selectedElement, FamilyInstance)
            If fi IsNot Nothing Then
                'GET FAMILY
                Dim fam As Family = fi.Symbol.Family
                'GET TYPE
                Dim elementType As ElementType = TryCast(doc.GetElement(selectedElement.GetTypeId()), ElementType)
                selectedElementFamily = fam.Name
                selectedElementType = elementType.Name
            Else
                'GET SYSTEM FAMILY
                Dim systemFamily As KeyValuePair(Of String, String) = ModSystemMaterials.GetSystemFamily(selectedElement, doc)
                ' GetSystemFamily signals "not found" with a default pair whose Key is Nothing,
                ' which keeps the "System" default and the empty type.
                If systemFamily.Key IsNot Nothing Then
                    selectedElementFamily = systemFamily.Key
                    selectedElementType = systemFamily.Value
                End If
            End If

            'GET THICKNESS
            Dim thickness As Double = 0.0
            ' Revit stores widths in feet, so width × 12 gives inches and × 25.4 gives
            ' millimetres; a 0.5 ft layer gives 6 in, then 152.4 mm, rounded to 152. The value is
            ' overwritten for each material that has a matching layer, so the result is the first
            ' matching layer of the last such material; with no match it stays 0.
            For Each materialId As ElementId In selectedElement.GetMaterialIds(False)
                'Get all materials and thicknesses through the elements layers
                Dim lCompoundStructure As CompoundStructure = GetCompoundStructure(selectedElement)

                If lCompoundStructure IsNot Nothing Then
                    For Each lCompoundStructureLayer In lCompoundStructure.GetLayers()
                        If lCompoundStructureLayer.MaterialId.IntegerValue = materialId.IntegerValue Then

                            'Create thickness
                            Dim thicknessIn As Double = lCompoundStructureLayer.Width * 12
                            thickness = thicknessIn * 25.4
                            ' Below 1 mm one decimal is kept, so that thin membranes do not round
                            ' to 0: a 0.002 ft layer gives 0.6096 mm, which becomes 0.6.
                            If thickness < 1 Then
                                thickness = Math.Round(thickness, 1)
                            Else
                                thickness = Math.Round(thickness, 0)
                            End If
                            ' This leaves only the layer loop; the material loop goes on to the
                            ' next material.
                            Exit For
                        End If
                    Next
                End If
            Next
            selectedElementThickness = thickness

            'Check if it's a curtain wall
            If TypeOf selectedElement Is Wall Then

                Dim NewWall As Wall = TryCast(selectedElement, Wall)

                ' For a curtain wall the primary fields describe its first panel and the mullion
                ' fields its first mullion. Both their materials are appended to the wall's list.
                If NewWall IsNot Nothing AndAlso NewWall.WallType.Kind = WallKind.Curtain Then
                    ' Retrieve the first panel or mullion id
                    Dim panelId As ElementId = NewWall.CurtainGrid.GetPanelIds().FirstOrDefault()
                    Dim mullionId As ElementId = NewWall.CurtainGrid.GetMullionIds().FirstOrDefault()

                    ' A grid without panels or mullions gives no id, and a first panel that is
                    ' not a Panel, such as an embedded wall or a door, gives Nothing: that part is
                    ' then left out.
                    Dim pa As Panel = If(panelId Is Nothing, Nothing, TryCast(doc.GetElement(panelId), Panel))
                    Dim mu As Mullion = If(mullionId Is Nothing, Nothing, TryCast(doc.GetElement(mullionId), Mullion))

                    ' The panel replaces the wall's own category, class, name, family and type.
                    ' The thickness found from the wall's layers is kept.
                    If pa IsNot Nothing Then
                        'PANEL
                        selectedElementCategory = pa.Category.Name
                        selectedElementClass = pa.GetType().Name
                        selectedElementName = pa.Name

                        'GET TYPE
                        Dim elementTypeId As ElementId = pa.GetTypeId()
                        Dim elementType As ElementType = TryCast(doc.GetElement(elementTypeId), ElementType)

                        'GET FAMILY
                        Dim fam As Family = pa.Symbol.Family
                        selectedElementFamily = fam.Name
                        selectedElementType = elementType.Name

                        For Each elementId2 As ElementId In pa.GetMaterialIds(False)
                            m = TryCast(doc.GetElement(elementId2), Material)
                            selectedElementMaterials.Add(m.Name)
                        Next
                    End If

                    ' Mullion materials go into the same list as wall and panel materials, so the
                    ' list does not record which part each name came from.
                    If mu IsNot Nothing Then
                        'MULLION
                        selectedMullionCategory = mu.Category.Name
                        selectedMullionClass = mu.GetType().Name
                        selectedMullionName = mu.Name

                        For Each elementId2 As ElementId In mu.GetMaterialIds(False)
                            m = TryCast(doc.GetElement(elementId2), Material)
                            selectedElementMaterials.Add(m.Name)
                        Next
                    End If

                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    Friend Sub ClearSelection(uidoc As UIDocument, doc As Document)

        Try
            Dim listOfIds As List(Of ElementId) = New List(Of ElementId)
            ' The selection is replaced with a list holding only InvalidElementId, which selects
            ' no element; any error is swallowed.
            listOfIds.Add(ElementId.InvalidElementId)
            uidoc.Selection.SetElementIds(listOfIds)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds collParameters and ParameterList from the element with the given id, keeping them
    ''' in step: each parameter stored in the dictionary is also appended to the list. When two
    ''' parameters share a definition name, only the first one reached is kept.
    ''' </summary>
    Public Sub AllParameters(doc As Document, id As ElementId)

        Dim elem As Element
        Dim value As Object = Nothing
        Dim param As Parameter
        Dim paramStorageType As StorageType

        Try
            collParameters = New Dictionary(Of String, ClsItems)
            ParameterList = New List(Of Parameter)

            elem = doc.GetElement(id)

            If elem Is Nothing Then Exit Sub

            ' Any exception stops the loop and shows its message. The entries collected up to that
            ' point remain in both collections.
            For Each param In elem.Parameters
                If param.Definition.Name IsNot Nothing Then
                    If Not collParameters.ContainsKey(param.Definition.Name) Then
                        paramStorageType = param.StorageType
                        Select Case paramStorageType
                            Case StorageType.ElementId
                                value = param.AsElementId()
                                Exit Select
                            Case StorageType.Integer
                                value = param.AsInteger()
                                Exit Select
                            Case StorageType.Double
                                value = param.AsDouble()
                                Exit Select
                            Case StorageType.String
                                value = param.AsString()
                                Exit Select
                            Case StorageType.None
                                value = Nothing
                                Exit Select
                        End Select
                        ' Parameters whose value is Nothing are left out of both collections. This
                        ' covers StorageType.None and string parameters that have no value.
                        If value IsNot Nothing Then
                            collParameters.Add(param.Definition.Name, New ClsItems With {
                                    .Propvalue = value.ToString,
                                    .Proptype = paramStorageType.ToString})
                            ParameterList.Add(param)
                        End If
                    End If

                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "SharedParameters")
        End Try
    End Sub

    ''' <summary>
    ''' Filters non-type elements whose type parameter equals the given type's id. The collector is
    ''' evaluated only when the caller iterates it. On failure a message is shown and Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetAllElementsUsingType(ByVal doc As Document, ByVal et As ElementType) As FilteredElementCollector

        Dim fec As FilteredElementCollector
        Try
            Dim paramId As BuiltInParameter = BuiltInParameter.ELEM_TYPE_PARAM
            ' An ElementId built from a BuiltInParameter identifies that parameter, so the
            ' provider reads each element's type id.
            Dim provider As ParameterValueProvider = New ParameterValueProvider(New ElementId(paramId))
            Dim evaluator As FilterNumericRuleEvaluator = New FilterNumericEquals()
            Dim rule As FilterRule = New FilterElementIdRule(provider, evaluator, et.Id)
            Dim filter As ElementParameterFilter = New ElementParameterFilter(rule)
            fec = New FilteredElementCollector(doc).WhereElementIsNotElementType().WherePasses(filter)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetAllElementsUsingType")
            Return Nothing
        End Try
        Return fec
    End Function

    ''' <summary>
    ''' Holds one parameter's value as text and the name of its storage type.
    ''' </summary>
    Public Class ClsItems
        Public Property Propvalue As Object
        Public Property Proptype As String
    End Class

End Module
