' Resolves the structural Material of a Revit element and sorts a Material into a MaterialType by
' its material class. For wall foundations, GetStructuralMaterialFromElement reads the material
' from the type. For other elements it tries the instance's structural material first and falls
' back to the type's. Any exception returns Nothing. GetMaterialType returns Unknown for classes
' it does not list.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System
Imports System.Collections.Generic

Module ModStructuralMaterial

    Public Function GetStructuralMaterialFromElement(element As Element, doc As Document) As Material
        Try
            ' Wall foundations skip the instance parameter and go straight to the type's material.
            If TypeOf element Is WallFoundation Then
                Dim typeId As ElementId = element.GetTypeId()
                Dim type As Element = doc.GetElement(typeId)
                Dim materialParam As Parameter = type.Parameter(BuiltInParameter.MATERIAL_ID_PARAM)
                If materialParam IsNot Nothing Then
                    Dim materialId As ElementId = materialParam.AsElementId()
                    ' TryCast gives Nothing when the id does not resolve to a Material, for
                    ' example an unset id.
                    Return TryCast(doc.GetElement(materialId), Material)
                Else
                    Return Nothing
                End If
            Else

                Dim materialParam As Parameter = element.Parameter(BuiltInParameter.STRUCTURAL_MATERIAL_PARAM)

                ' A parameter that exists but has no value is treated like a missing one, so the
                ' type's material is used instead.
                If materialParam IsNot Nothing AndAlso materialParam.HasValue Then
                    Dim materialId As ElementId = materialParam.AsElementId()
                    Return TryCast(doc.GetElement(materialId), Material)
                Else
                    Dim typeId As ElementId = element.GetTypeId()
                    ' If the element has no type, GetElement yields Nothing and the Parameter call
                    ' throws; the Catch turns that into Nothing.
                    Dim type As Element = doc.GetElement(typeId)
                    Dim materialParam2 As Parameter = type.Parameter(BuiltInParameter.MATERIAL_ID_PARAM)
                    If materialParam2 IsNot Nothing Then
                        Dim materialId As ElementId = materialParam2.AsElementId()
                        Return TryCast(doc.GetElement(materialId), Material)
                    Else
                        Return Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reads material.MaterialClass directly, so a Nothing material or class throws here rather
    ''' than returning Unknown.
    ''' </summary>
    Public Function GetMaterialType(material As Material) As MaterialType

        Dim structuralMaterial As MaterialType = MaterialType.Unknown
        Dim steelClasses As New List(Of String)
        steelClasses.Add("METAL")
        Dim timberClasses As New List(Of String) From {
        "WOOD"
    }
        Dim concreteClasses As New List(Of String) From {
        "CONCRETE",
        "MASONRY"
    }
        ' The class is upper-cased before matching, so "Metal" or "metal" gives Steel, and
        ' "Masonry" counts as Concrete; Rebar is never returned by this function.
        If steelClasses.Contains(material.MaterialClass.ToUpper()) Then
            structuralMaterial = MaterialType.Steel
        ElseIf timberClasses.Contains(material.MaterialClass.ToUpper()) Then
            structuralMaterial = MaterialType.Timber
        ElseIf concreteClasses.Contains(material.MaterialClass.ToUpper()) Then
            structuralMaterial = MaterialType.Concrete

        End If
        Return structuralMaterial
    End Function

End Module
