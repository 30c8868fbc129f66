' Builds a material take-off in the shared materials.Materials list from the elements of the host
' document and any selected linked documents. GetMaterials walks each included category and
' resolves each element's family, type and structural material. It then adds either one row per
' element or one row per material, and hands curtain walls to GetCurtainWalls/AddCurtainWall,
' hosted rebar to GetRebars/AddRebar and elements without material quantities to NoMaterials. Each
' path converts Revit's feet-based values to metric beside imperial, derives a thickness where it
' can, looks up a user mapping, and merges its row into an existing one when category, class,
' name, type, unit and thickness all match. GetMaterials reads categories,
' selectedLinkedDocuments, userMappings, unitCostValue and userClassificationValue as shared
' state, and selectedPhase through GetElements.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.UI
Imports System.Windows
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.Attributes
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing

Module ModMaterials

    ''' <summary>
    ''' Reads the shared category settings, linked-document selection and user mappings, and only
    ''' adds to or updates materials.Materials without clearing it. Running it twice over the same
    ''' list therefore counts each element twice in every matching row and doubles that row's summed
    ''' quantities.
    ''' </summary>
    Sub GetMaterials(uidoc As UIDocument, doc As Document)

        Dim structureMaterial As Material
        Dim revitFamily As String
        Dim structuralMaterial As String
        Dim revitType As String = ""
        Dim familyName As String = ""
        Dim isSplitted As Boolean
        Dim isIncluded As Boolean
        Dim isPart As Boolean = False
        Dim hostElement As Element = Nothing

        ' Names that produce no row. A name is compared after its underscores are removed and it
        ' is trimmed and lowercased, so "_Air " and "AIR" both match "air".
        Dim excludedMaterials As New StringCollection
        excludedMaterials.Add("air")
        excludedMaterials.Add("logo")

        Try
            ' Element list shared by every category pass: non-type elements of the host and of
            ' each selected linked document, as returned by GetElements.
            Dim elements As IList(Of Element) = GetElements(doc)
            Dim mepElements As IList(Of Element) = GetMepElements(doc)
            Dim otherElements As IList(Of Element) = GetOtherElements(doc)

            ' Metric values sit beside their imperial counterparts. Revit reports feet-based
            ' values, which the code multiplies by 0.092903 for square metres, 0.0283168466 for
            ' cubic metres, 1/27 (0.037037…) for cubic yards and 0.3048 for metres.
            Dim area As Double = 0
            Dim volume As Double = 0
            Dim length As Double = 0
            Dim mass As Double = 0
            Dim pcs As Integer = 0
            Dim material As String = ""
            Dim lengthft As Double = 0
            Dim areaSqFt As Double = 0
            Dim volumeCuFt As Double = 0
            Dim volumeCuYd As Double = 0

            ' Only categories flagged Included are processed. Each category's BuiltInCategory
            ' value is compared with the element's category id as an integer.
            For Each category As CategoryInfo In categories.Categories
                If category.Included Then

                    ' The whole element list is filtered again for every category. Elements
                    ' without a category never match. The query is lazy, so it runs when the loop
                    ' below starts.
                    Dim revitElements = From element In elements
                                        Where element.Category IsNot Nothing AndAlso category.BuiltInCategory = element.Category.Id.IntegerValue
                                        Select element

                    For Each element As Element In revitElements
                        ' Reset per element so a part flag from the previous element cannot leak
                        ' into this one.
                        isPart = False

                        ' Used as the row id of an unsplit row. Split rows use the material id
                        ' instead.
                        Dim elementId As Integer = element.Id.IntegerValue

                        ' Defaults for a system element. A family instance or a GetSystemFamily
                        ' result overwrites them.
                        revitFamily = "System"
                        structuralMaterial = ""
                        revitType = ""
                        familyName = ""

                        Dim famInst As FamilyInstance = TryCast(element, FamilyInstance)

                        ' Types are looked up in the element's own document, which for an element
                        ' of a selected linked document is not the host document.
                        If Not famInst Is Nothing Then
                            ' For a family instance the family name fills the family column and
                            ' also serves as the key into the category's family settings. The
                            ' structural material comes from the family's StructuralMaterialType.
                            Dim fam As Family = famInst.Symbol.Family
                            Dim eltId As ElementId = element.GetTypeId()
                            Dim eltType As ElementType = TryCast(element.Document.GetElement(eltId), ElementType)
                            revitFamily = fam.Name
                            revitType = eltType.Name
                            structuralMaterial = fam.StructuralMaterialType.ToString
                            familyName = revitFamily
                        Else
                            ' Other elements take family and type from GetSystemFamily: Key is the
                            ' family and Value the type, and the type name becomes the settings
                            ' key. When Key is Nothing, the family stays "System" and the type
                            ' stays empty.
                            Dim systemFamily = GetSystemFamily(element, doc)
                            If Not (systemFamily.Key Is Nothing) Then
                                revitFamily = systemFamily.Key
                                revitType = systemFamily.Value
                                familyName = revitType
                            End If
                        End If

                        ' Falls back to GetStructuralMaterialFromElement passed through
                        ' GetMaterialType. Any exception there leaves the value empty instead of
                        ' stopping the element.
                        If structuralMaterial = "" Then
                            Try
                                structuralMaterial = GetMaterialType(GetStructuralMaterialFromElement(element, doc)).ToString
                            Catch ex As Exception
                                structuralMaterial = ""
                            End Try
                        End If

                        ' The category's unit is the default. A matching family setting replaces
                        ' it, and the thickness checks further down may turn it into "Area".
                        Dim u As String = category.Unit

                        ' When neither lookup produced a name, the element's own name is used to
                        ' find family settings.
                        If familyName = "" Then
                            familyName = element.Name
                        End If

                        ' Without a matching family setting an element is included and split per
                        ' material.
                        isSplitted = True
                        isIncluded = True

                        ' Family settings match by exact name, and the first match wins if names
                        ' repeat.
                        Dim familySettings = category.Families.FirstOrDefault(Function(p) p.Name = familyName)

                        If Not familySettings Is Nothing Then
                            isSplitted = familySettings.Split
                            isIncluded = familySettings.Included
                            u = familySettings.Unit
                        End If

                        ' An excluded element produces nothing. Curtain panels and mullions are
                        ' skipped here because GetCurtainWalls reports those belonging to curtain
                        ' walls when it visits the wall.
                        If isIncluded = True AndAlso Not (category.Name = "Curtain Panels" Or category.Name = "Curtain Wall Mullions") Then

                            If TypeOf element Is Wall Then
                                Dim tempWall As Wall = TryCast(element, Wall)
                                If Not tempWall Is Nothing Then
                                    ' A curtain wall gets no row of its own. Its panels and
                                    ' mullions are reported through GetCurtainWalls with the wall
                                    ' as host. Continue For then moves to the next element, so the
                                    ' wall's rebar, split and unsplit handling are all skipped.
                                    If tempWall.WallType.Kind = WallKind.Curtain Then
                                        GetCurtainWalls(element, tempWall, doc, u, False)
                                        Continue For
                                    End If
                                End If
                            End If

                            If category.Name = "Parts" Then
                                If TypeOf element Is Part Then
                                    ' A part is reported against the host of its first source
                                    ' element, and hostElement replaces the part in the row's
                                    ' element list. isPart is reset for each element, but
                                    ' hostElement keeps its last value.
                                    Dim sourceElementId As ElementId = TryCast(element, Part).GetSourceElementIds().FirstOrDefault().HostElementId
                                    hostElement = doc.GetElement(sourceElementId)
                                    isPart = True
                                End If
                            End If

                            ' Rebar hosted by the element is reported as separate rows by
                            ' GetRebars, in addition to the element's own rows. GetRebarHostData
                            ' gives Nothing for an element that cannot host rebar. Any error while
                            ' reading or adding rebar is ignored so that the element itself is
                            ' still processed.
                            Dim rebarHostTest As RebarHostData = RebarHostData.GetRebarHostData(element)
                            Try
                                If Not rebarHostTest Is Nothing AndAlso rebarHostTest.GetRebarsInHost().Count > 0 Then
                                    GetRebars(element, rebarHostTest, doc, u, False)
                                End If
                            Catch ex As Exception

                            End Try

                            ' Unsplit: the element becomes one row named after the element rather
                            ' than after one of its materials. Rows from several elements merge
                            ' when their six identifying fields match.
                            If Not isSplitted Then

                                ' Each unsplit element starts from zero quantities and counts as
                                ' one piece.
                                area = 0
                                volume = 0
                                areaSqFt = 0
                                volumeCuFt = 0
                                volumeCuYd = 0
                                pcs = 1
                                mass = 0
                                material = element.Name

                                If (areaSqFt = 0) AndAlso (volumeCuFt = 0) Then
                                    ' Keeps the largest single area and the largest single volume
                                    ' over the element's materials rather than their sums.
                                    ' Example: materials with 100 and 60 sq ft and 5 and 3 cu ft
                                    ' give 100 sq ft (9.29 m²) and 5 cu ft (0.1416 m³).
                                    For Each eltMaterialId As ElementId In element.GetMaterialIds(False)
                                        structureMaterial = TryCast(doc.GetElement(eltMaterialId), Material)

                                        ' A material id of a linked element is not found in the
                                        ' host document, so each selected linked document is
                                        ' searched in turn and the first hit is used.
                                        If structureMaterial Is Nothing Then
                                            For Each linkedDocument In selectedLinkedDocuments
                                                structureMaterial = TryCast(linkedDocument.GetElement(eltMaterialId), Material)
                                                If Not structureMaterial Is Nothing Then
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                        If Not structureMaterial Is Nothing Then

                                            Dim materialArea As Double = element.GetMaterialArea(structureMaterial.Id, False)
                                            Dim materialVolume As Double = element.GetMaterialVolume(structureMaterial.Id)

                                            If materialArea > areaSqFt Then
                                                areaSqFt = materialArea
                                                area = materialArea * 0.092903
                                            End If
                                            If materialVolume > volumeCuFt Then
                                                volumeCuFt = materialVolume
                                                volumeCuYd = materialVolume * 0.037037037037037
                                                volume = materialVolume * 0.0283168466
                                            End If
                                        End If
                                    Next
                                End If

                                ' Element-level "Area" and "Volume" parameters, when present,
                                ' replace the material-based values found above.
                                If Not (element.LookupParameter("Area") Is Nothing) Then
                                    areaSqFt = element.LookupParameter("Area").AsDouble
                                    area = areaSqFt * 0.092903
                                End If
                                If Not (element.LookupParameter("Volume") Is Nothing) Then
                                    volumeCuFt = element.LookupParameter("Volume").AsDouble
                                    volumeCuYd = volumeCuFt * 0.037037037037037
                                    volume = volumeCuFt * 0.0283168466
                                End If
                                ' Length comes from the curve length parameter in feet and is
                                ' rounded to 0.01 ft and to 0.01 m. For example, 10 ft gives
                                ' lengthft 10 and length 3.05.
                                If Not (element.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH) Is Nothing) Then
                                    lengthft = Math.Round(element.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH).AsDouble, 2)
                                    length = Math.Round(element.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH).AsDouble * 0.3048, 2)
                                End If
                                ' Anything under 0.001 m counts as no length, so a parameter named
                                ' "Length" is tried instead.
                                If length < 0.001 Then
                                    If Not (element.LookupParameter("Length") Is Nothing) Then
                                        lengthft = Math.Round(element.LookupParameter("Length").AsDouble, 2)
                                        length = Math.Round(element.LookupParameter("Length").AsDouble * 0.3048, 2)
                                    End If
                                End If

                                ' Thickness is held in millimetres and thicknessIn in inches.
                                ' isCalculated records that a thickness was read here or derived
                                ' below.
                                Dim thickness As Double = 0
                                Dim thicknessIn As Double = 0
                                Dim isCalculated As Boolean = False

                                ' Doors and structural foundations take thickness from their
                                ' type's "Thickness" parameter. Feet times 304.8 gives millimetres
                                ' rounded to a whole number, and inches are derived from that
                                ' rounded value: 0.5 ft gives 152 mm and 5.98 in.
                                If category.Name = "Doors" Or category.Name = "Structural Foundations" Then
                                    Dim eltTypeId As ElementId = element.GetTypeId()
                                    Dim eltType As ElementType = TryCast(element.Document.GetElement(eltTypeId), ElementType)
                                    Dim thicknessParameter = eltType.LookupParameter("Thickness")
                                    If Not thicknessParameter Is Nothing Then
                                        thickness = Math.Round(thicknessParameter.AsDouble * 304.8, 0)
                                        thicknessIn = Math.Round(thickness / 25.4, 2)
                                        isCalculated = True
                                    End If
                                End If
                                ' Walls read the same way, but from the type's "Width" parameter.
                                If category.Name = "Walls" Then
                                    Dim eltTypeId As ElementId = element.GetTypeId()
                                    Dim eltType As ElementType = TryCast(element.Document.GetElement(eltTypeId), ElementType)
                                    Dim thicknessParameter = eltType.LookupParameter("Width")
                                    If Not thicknessParameter Is Nothing Then
                                        thickness = Math.Round(thicknessParameter.AsDouble * 304.8, 0)
                                        thicknessIn = Math.Round(thickness / 25.4, 2)
                                        isCalculated = True
                                    End If
                                End If

                                ' The CLR class name, such as Wall or FamilyInstance, is one of
                                ' the six fields that identify a row.
                                Dim className As String = element.GetType.Name
                                Dim materialName As String = material
                                materialName = materialName.Replace("_", "")

                                ' Continue For here leaves the element loop, so an excluded name
                                ' ends all processing of this element.
                                If excludedMaterials.Contains(materialName.Trim.ToLower) Then
                                    Continue For
                                End If

                                ' The element's own category name is the default; walls replace it
                                ' below.
                                Dim categoryName As String = element.Category.Name
                                Dim categoryId As Integer = element.Category.Id.IntegerValue

                                ' Walls are grouped by type mark: a mark of "EXT" gives the
                                ' category "EXT Walls", and an empty mark gives "Unclassified
                                ' Walls".
                                If category.Name = "Walls" Then
                                    Dim eltTypeId As ElementId = element.GetTypeId()
                                    Dim eltType As ElementType = TryCast(element.Document.GetElement(eltTypeId), ElementType)
                                    Dim catParam As Parameter = eltType.Parameter(BuiltInParameter.ALL_MODEL_TYPE_MARK)
                                    If (String.IsNullOrEmpty(catParam.AsValueString)) Then
                                        categoryName = "Unclassified Walls"
                                    Else
                                        categoryName = catParam.AsValueString & " Walls"
                                    End If
                                End If

                                ' With no thickness found so far, volume over area gives metres,
                                ' and times 1000 gives millimetres. Example: 0.6 m³ over 3 m²
                                ' gives 200 mm and 7.87 in.
                                If area > 0 And volume > 0 Then
                                    If Math.Abs(thickness) < 0.001 Then
                                        thickness = Math.Round(volume / area * 1000, 0)
                                        thicknessIn = Math.Round(thickness / 25.4, 2)
                                        isCalculated = True
                                    End If
                                End If

                                ' A unit other than Pieces or Length falls back to Area when no
                                ' thickness was found, so a zero-thickness Volume row becomes an
                                ' Area row. This must come before the mapping and merge lookups,
                                ' because both include the unit.
                                If u <> "Pieces" Then
                                    If u <> "Length" Then
                                        If Math.Abs(thickness) < 0.001 Then
                                            u = "Area"
                                        End If
                                    End If
                                End If

                                ' For a part, the part's host element is listed instead of the
                                ' part.
                                Dim list = New List(Of Element)
                                If Not isPart Then
                                    list.Add(element)
                                Else
                                    list.Add(hostElement)
                                End If

                                Dim elknotes = ""
                                Dim elementParameters = GetElementParameters(element)
                                Dim materialParameters As New Dictionary(Of String, String)
                                ' Rows built in this method carry the shared unit cost and
                                ' classification value. Rows from the curtain, rebar and
                                ' no-material helpers carry zero cost and an empty classification.
                                Dim userClassificationCost As Double = unitCostValue
                                Dim classificationValue As String = userClassificationValue
                                Dim mappedId As String = ""
                                Dim mappedName As String = ""
                                Dim isMapped As Boolean = False

                                ' A mapping applies only when all six identifying fields match
                                ' exactly, thickness included, so changing how thickness is
                                ' rounded changes which mappings hit.
                                Dim foundMapping = userMappings.FirstOrDefault(Function(f) f.Category = categoryName AndAlso f.Class = className AndAlso f.Name = materialName AndAlso f.Type = revitType AndAlso f.Unit = u AndAlso f.Thickness = thickness)

                                If Not foundMapping Is Nothing Then
                                    mappedId = foundMapping.Id
                                    mappedName = foundMapping.Mapped
                                    isMapped = True
                                End If

                                ' The unsplit row uses the element id as its id and an empty
                                ' material-parameter dictionary. Its twentieth argument is True,
                                ' where the split and helper rows pass False.
                                Dim c = New MaterialInfo(elementId, materialName, revitFamily, revitType, className, structuralMaterial, 1, categoryId, categoryName, u, area, volume, length, mass, pcs, thickness, thicknessIn, isCalculated, False, True, mappedId, mappedName, isMapped, "", list, elknotes, userClassificationCost, classificationValue, elementParameters, materialParameters, " ", lengthft, areaSqFt, volumeCuFt, volumeCuYd)

                                ' Rows merge when category, class, name, type, unit and thickness
                                ' all match. Every path in this module uses the same six-field
                                ' key, so rows from different paths can merge with each other.
                                Dim materialItem = materials.Materials.FirstOrDefault(Function(p) p.Category = categoryName AndAlso p.Class = className AndAlso p.Name = materialName AndAlso p.Type = revitType AndAlso p.Unit = u AndAlso p.Thickness = thickness)

                                If materialItem Is Nothing Then
                                    materials.Materials.Add(c)
                                Else
                                    ' A merge counts the element once more, adds its area, volume
                                    ' and pieces, and appends the element (or the part's host) to
                                    ' the row's element list.
                                    materialItem.Count += 1
                                    materialItem.Area += c.Area
                                    materialItem.AreaSqFt += c.AreaSqFt
                                    materialItem.Volume += c.Volume
                                    materialItem.VolumeCuFt += c.VolumeCuFt
                                    materialItem.VolumeCuYd += c.VolumeCuYd
                                    materialItem.Pcs += c.Pcs
                                    If Not isPart Then
                                        materialItem.Elements.Add(element)
                                    Else
                                        materialItem.Elements.Add(hostElement)
                                    End If
                                End If

                            End If

                            ' Split: one row per material of the element.
                            If isSplitted Then

                                ' A category without material quantities gets one element-named
                                ' row from NoMaterials instead.
                                If Not element.Category.HasMaterialQuantities Then
                                    NoMaterials(element, doc, u)
                                Else

                                    ' GetMaterialIds(False) lists the element's non-paint
                                    ' materials. Each one is resolved in the host document first,
                                    ' then in the linked documents.
                                    For Each eltMaterialId As ElementId In element.GetMaterialIds(False)

                                        structureMaterial = TryCast(doc.GetElement(eltMaterialId), Material)

                                        If structureMaterial Is Nothing Then
                                            For Each linkedDocument In selectedLinkedDocuments
                                                structureMaterial = TryCast(linkedDocument.GetElement(eltMaterialId), Material)
                                                If Not structureMaterial Is Nothing Then
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                        ' The material id is the row id. It is also matched below
                                        ' against the material ids of compound-structure layers.
                                        Dim materialId As Integer = structureMaterial.Id.IntegerValue

                                        Dim className As String = element.GetType.Name
                                        Dim materialName As String = structureMaterial.Name
                                        materialName = materialName.Replace("_", "")

                                        If excludedMaterials.Contains(materialName.Trim.ToLower) Then
                                            ' Continue For here moves on to the element's next
                                            ' material, not the next element.
                                            Continue For
                                        End If

                                        Dim categoryName As String = element.Category.Name
                                        Dim categoryId As Integer = element.Category.Id.IntegerValue
                                        ' Per-material area and volume in metric and imperial. The
                                        ' False argument asks for the non-paint material area.
                                        Dim materialArea As Double = element.GetMaterialArea(structureMaterial.Id, False) * 0.092903
                                        Dim materialVolume As Double = element.GetMaterialVolume(structureMaterial.Id) * 0.0283168466
                                        Dim materialAreaSqFt As Double = element.GetMaterialArea(structureMaterial.Id, False)
                                        Dim materialVolumeCuFt As Double = element.GetMaterialVolume(structureMaterial.Id)
                                        Dim materialVolumeCuYd As Double = materialVolumeCuFt * 0.037037037037037
                                        Dim materialLength As Double = 0
                                        Dim materialLengthFt As Double = 0
                                        Dim materialMass As Double = 0
                                        Dim materialPcs As Integer = 1

                                        ' Try get length through built-in parameter
                                        If Not (element.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH) Is Nothing) Then
                                            materialLength = element.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH).AsDouble * 0.3048
                                            materialLengthFt = element.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH).AsDouble
                                            materialLength = Math.Round(materialLength, 2)
                                            materialLengthFt = Math.Round(materialLengthFt, 2)
                                        End If
                                        ' Same fallback rule as the unsplit path, but the values
                                        ' are kept per material. For example, 12.5 ft gives 3.81 m
                                        ' and 12.5 ft.
                                        If materialLength < 0.001 Then
                                            If Not (element.LookupParameter("Length") Is Nothing) Then
                                                materialLength = element.LookupParameter("Length").AsDouble * 0.3048
                                                materialLengthFt = element.LookupParameter("Length").AsDouble
                                                materialLength = Math.Round(materialLength, 2)
                                                materialLengthFt = Math.Round(materialLengthFt, 2)
                                            End If
                                        End If

                                        Dim thickness As Double = 0
                                        Dim thicknessIn As Double = 0
                                        Dim isCalculated As Boolean = False
                                        ' For a layered element, the width of the first layer that
                                        ' uses this material gives its thickness: feet times 12
                                        ' gives inches, and inches times 25.4 gives millimetres.
                                        ' Values under 1 mm keep one decimal; others are rounded
                                        ' to whole millimetres. Example: a 0.0328 ft layer gives
                                        ' 0.39 in and 10 mm.
                                        Dim cs = GetCompoundStructure(element)
                                        If Not cs Is Nothing Then
                                            For Each layer As CompoundStructureLayer In cs.GetLayers
                                                If layer.MaterialId.IntegerValue = materialId Then
                                                    thicknessIn = layer.Width * 12
                                                    thickness = thicknessIn * 25.4
                                                    isCalculated = True
                                                    thicknessIn = Math.Round(thicknessIn, 2)
                                                    If thickness < 1 Then
                                                        thickness = Math.Round(thickness, 1)
                                                    Else
                                                        thickness = Math.Round(thickness, 0)
                                                    End If
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                        ' Foundation type parameters replace any layer thickness.
                                        ' When both parameters exist, "Foundation Thickness" is
                                        ' applied last and wins. isCalculated keeps whatever value
                                        ' it had.
                                        If category.Name = "Structural Foundations" Then
                                            Dim eltTypeId As ElementId = element.GetTypeId()
                                            Dim eltType As ElementType = TryCast(element.Document.GetElement(eltTypeId), ElementType)
                                            Dim thicknessParameter = eltType.LookupParameter("Thickness")
                                            Dim foundationThicknessParameter = eltType.LookupParameter("Foundation Thickness")
                                            If Not thicknessParameter Is Nothing Then
                                                thickness = Math.Round(thicknessParameter.AsDouble * 304.8, 0)
                                                thicknessIn = Math.Round(thickness / 25.4, 2)
                                            End If
                                            If Not foundationThicknessParameter Is Nothing Then
                                                thickness = Math.Round(foundationThicknessParameter.AsDouble * 304.8, 0)
                                                thicknessIn = Math.Round(thickness / 25.4, 2)
                                            End If
                                        End If

                                        ' The door type's "Thickness" likewise replaces any layer
                                        ' thickness.
                                        If category.Name = "Doors" Then
                                            Dim eltTypeId As ElementId = element.GetTypeId()
                                            Dim eltType As ElementType = TryCast(element.Document.GetElement(eltTypeId), ElementType)
                                            Dim thicknessParameter = eltType.LookupParameter("Thickness")
                                            If Not thicknessParameter Is Nothing Then
                                                thickness = Math.Round(thicknessParameter.AsDouble * 304.8, 0)
                                                thicknessIn = Math.Round(thickness / 25.4, 2)
                                            End If
                                        End If

                                        ' Same type-mark grouping as in the unsplit path.
                                        If category.Name = "Walls" Then
                                            Dim eltTypeId As ElementId = element.GetTypeId()
                                            Dim eltType As ElementType = TryCast(element.Document.GetElement(eltTypeId), ElementType)
                                            Dim catParam As Parameter = eltType.Parameter(BuiltInParameter.ALL_MODEL_TYPE_MARK)
                                            If (String.IsNullOrEmpty(catParam.AsValueString)) Then
                                                categoryName = "Unclassified Walls"
                                            Else
                                                categoryName = catParam.AsValueString & " Walls"
                                            End If
                                        End If

                                        ' The volume-over-area fallback here uses this material's
                                        ' own quantities, not the element's.
                                        If materialArea > 0 And materialVolume > 0 Then
                                            If Math.Abs(thickness) < 0.001 Then
                                                thickness = Math.Round(materialVolume / materialArea * 1000, 0)
                                                thicknessIn = Math.Round(thickness / 25.4, 2)
                                                isCalculated = True
                                            End If
                                        End If

                                        ' u is shared by all of the element's materials, so once
                                        ' it becomes Area for one material it stays Area for the
                                        ' materials that follow.
                                        If u <> "Pieces" Then
                                            If u <> "Length" Then
                                                If Math.Abs(thickness) < 0.001 Then
                                                    u = "Area"
                                                End If
                                            End If
                                        End If

                                        If Not structureMaterial Is Nothing Then

                                            Dim elementList = New List(Of Element)
                                            If Not isPart Then
                                                elementList.Add(element)
                                            Else
                                                elementList.Add(hostElement)
                                            End If

                                            Dim elknotes = ""
                                            Dim elementParameters = GetElementParameters(element)
                                            ' Split rows carry the material's parameters. Unsplit
                                            ' rows carry an empty dictionary.
                                            Dim materialParameters As Dictionary(Of String, String) = GetMaterialParameters(structureMaterial)
                                            Dim userClassificationCost As Double = unitCostValue
                                            Dim classificationValue As String = userClassificationValue
                                            Dim mappedId As String = ""
                                            Dim mappedName As String = ""
                                            Dim isMapped As Boolean = False

                                            Dim foundMapping = userMappings.FirstOrDefault(Function(f) f.Category = categoryName AndAlso f.Class = className AndAlso f.Name = materialName AndAlso f.Type = revitType AndAlso f.Unit = u AndAlso f.Thickness = thickness)

                                            If Not foundMapping Is Nothing Then
                                                mappedId = foundMapping.Id
                                                mappedName = foundMapping.Mapped
                                                isMapped = True
                                            End If

                                            ' A split row uses the material id as its id, the
                                            ' material's own parameters, and the structural
                                            ' material resolved for the whole element.
                                            Dim c = New MaterialInfo(materialId, materialName, revitFamily, revitType, className, structuralMaterial, 1, categoryId, categoryName, u, materialArea, materialVolume, materialLength, materialMass, materialPcs, thickness, thicknessIn, isCalculated, False, False, mappedId, mappedName, isMapped, "", elementList, elknotes, userClassificationCost, classificationValue, elementParameters, materialParameters, " ", materialLengthFt, materialAreaSqFt, materialVolumeCuFt, materialVolumeCuYd)

                                            Dim materialItem = materials.Materials.FirstOrDefault(Function(p) p.Category = categoryName AndAlso p.Class = className AndAlso p.Name = materialName AndAlso p.Type = revitType AndAlso p.Unit = u AndAlso p.Thickness = thickness)

                                            If materialItem Is Nothing Then
                                                materials.Materials.Add(c)
                                            Else
                                                materialItem.Count += 1
                                                materialItem.Area += c.Area
                                                materialItem.AreaSqFt += c.AreaSqFt
                                                materialItem.Volume += c.Volume
                                                materialItem.VolumeCuFt += c.VolumeCuFt
                                                materialItem.VolumeCuYd += c.VolumeCuYd
                                                materialItem.Pcs += c.Pcs
                                                ' When a split row is merged, Length, LengthFt and
                                                ' Mass are set to 0 instead of summed, so only a row
                                                ' built from a single element shows a length.
                                                materialItem.Length = 0
                                                materialItem.LengthFt = 0
                                                materialItem.Mass = 0
                                                If Not isPart Then
                                                    materialItem.Elements.Add(element)
                                                Else
                                                    materialItem.Elements.Add(hostElement)
                                                End If
                                            End If
                                        End If
                                    Next

                                End If

                            End If

                        End If

                    Next
                End If
            Next

        Catch ex As Exception
            ' Any exception not caught further in stops the whole take-off with a dialog. Rows
            ' already added to materials.Materials stay there.
            TaskDialog.Show("GetMaterials", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reports the materials of a curtain wall's panels and mullions through AddCurtainWall, with
    ''' the wall passed as host so that the wall is the listed element of every row. Panel and
    ''' mullion ids come from the wall's curtain grid and are resolved in doc, as are their material
    ''' ids. An id that does not resolve to a Panel, Mullion or Material is skipped.
    ''' </summary>
    Sub GetCurtainWalls(host As Element, wall As Wall, doc As Document, unit As String, split As Boolean)
        Dim t As List(Of ElementId) = wall.CurtainGrid.GetPanelIds().ToList
        Dim t2 As List(Of ElementId) = wall.CurtainGrid.GetMullionIds().ToList

        Try

            For Each e In t
                Dim p As Panel = TryCast(doc.GetElement(e), Panel)
                If Not p Is Nothing Then
                    ' Distinct so that a material appearing twice on one panel leads to a single
                    ' AddCurtainWall call.
                    Dim list As List(Of ElementId) = p.GetMaterialIds(False).Distinct.ToList
                    For Each eltMaterialId In list
                        Dim eltMaterial As Material = TryCast(doc.GetElement(eltMaterialId), Material)
                        If Not eltMaterial Is Nothing Then
                            AddCurtainWall(host, p, doc, eltMaterialId, unit)
                        End If
                    Next
                End If
            Next

            ' Mullions are handled the same way after all panels.
            For Each e In t2
                Dim m As Mullion = TryCast(doc.GetElement(e), Mullion)
                If Not m Is Nothing Then
                    Dim list As List(Of ElementId) = m.GetMaterialIds(False).Distinct.ToList
                    For Each eltMaterialId In list
                        Dim eltMaterial As Material = TryCast(doc.GetElement(eltMaterialId), Material)
                        If Not eltMaterial Is Nothing Then
                            AddCurtainWall(host, m, doc, eltMaterialId, unit)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' An error stops the remaining panels and mullions of this wall only; GetMaterials
            ' continues with its next element.
            TaskDialog.Show(ex.Message, "GetCurtainWalls")
        End Try

    End Sub

    ''' <summary>
    ''' Builds one row for one material of a panel or mullion and merges it with the same six-field
    ''' key as GetMaterials. The host wall, not the panel or mullion, goes into the element list,
    ''' and the material id is the row id.
    ''' </summary>
    Sub AddCurtainWall(host As Element, elem As Element, doc As Document, matid As ElementId, unit As String)
        Dim revitFamily As String = "System"
        Dim revitType As String = ""
        Dim structuralMaterial As String = ""
        Try

            ' Category and class come from the panel or mullion, so these rows sit under the
            ' curtain panel and mullion categories, not under walls.
            Dim categoryName As String = elem.Category.Name
            Dim categoryId As Integer = elem.Category.Id.IntegerValue

            Dim className As String = elem.GetType().Name
            Dim structureMaterial As Material = TryCast(doc.GetElement(matid), Material)
            Dim materialName As String = structureMaterial.Name
            Dim material As String = materialName.Replace("_", "")
            ' Family and type resolution follows GetMaterials, except that the type is looked up
            ' in doc.
            Dim famInst As FamilyInstance = TryCast(elem, FamilyInstance)

            If Not famInst Is Nothing Then
                Dim fam As Family = famInst.Symbol.Family
                revitFamily = fam.Name
                Dim eltTypeId As ElementId = elem.GetTypeId()
                Dim eltType As ElementType = TryCast(doc.GetElement(eltTypeId), ElementType)
                revitType = eltType.Name
                structuralMaterial = fam.StructuralMaterialType.ToString
            Else
                Dim systemFamily = GetSystemFamily(elem, doc)
                If Not (systemFamily.Key Is Nothing) Then
                    revitFamily = systemFamily.Key
                    revitType = systemFamily.Value
                End If
            End If

            If structuralMaterial = "" Then
                Try
                    structuralMaterial = GetMaterialType(GetStructuralMaterialFromElement(elem, doc)).ToString
                Catch ex As Exception
                    structuralMaterial = ""
                End Try
            End If

            ' Quantities for this material only, converted from square and cubic feet.
            Dim area As Double = elem.GetMaterialArea(matid, False) * 0.092903
            Dim areaSqFt As Double = elem.GetMaterialArea(matid, False)
            Dim volume As Double = elem.GetMaterialVolume(matid) * 0.0283168466
            Dim volumeCuFt As Double = elem.GetMaterialVolume(matid)
            Dim volumeCuYd As Double = volumeCuFt * 0.037037037037037

            Dim mass As Double = 0
            Dim length As Double = 0
            Dim lengthft As Double = 0
            Dim pcs As Integer = 1
            Dim thickness As Double = 0
            Dim thicknessIn As Double = 0
            Dim isCalculated As Boolean = False

            ' Mullions are measured by length and volume. Area is cleared, the unit is forced to
            ' Volume, and length is rounded to whole metres and whole feet; for example, 10 ft
            ' gives 3 m and 10 ft. With area at 0 no thickness is derived, so mullion rows have
            ' thickness 0.
            If categoryName = "Curtain Wall Mullions" Then
                area = 0
                unit = "Volume"

                Dim curtainMullionLength = elem.LookupParameter("Length")
                If Not (curtainMullionLength Is Nothing) Then
                    length = Math.Round(curtainMullionLength.AsDouble * 0.3048, 0)
                    lengthft = Math.Round(curtainMullionLength.AsDouble, 0)
                End If
            End If

            ' Panels get their thickness from volume over area: 20 sq ft (1.858 m²) and 0.833 cu
            ' ft (0.0236 m³) give 13 mm and 0.51 in. No Area fallback for the unit is applied on
            ' this path.
            If area > 0 And volume > 0 Then
                thickness = Math.Round(volume / area * 1000, 0)
                thicknessIn = Math.Round(thickness / 25.4, 2)
                isCalculated = True
            End If


            Dim elknotes = ""
            ' These locals replace the shared classification and cost, so curtain rows carry an
            ' empty classification, zero cost and empty parameter dictionaries.
            Dim userClassificationValue = ""
            Dim elementParameters = New Dictionary(Of String, String)
            Dim materialParameters = New Dictionary(Of String, String)
            Dim elements = New List(Of Element)
            elements.Add(host)
            Dim userClassificationCost As Double
            Dim mappedId As String = ""
            Dim mappedName As String = ""
            Dim isMapped As Boolean = False
            Dim foundMapping = userMappings.FirstOrDefault(Function(f) f.Category = categoryName AndAlso f.Class = className AndAlso f.Name = material AndAlso f.Type = revitType AndAlso f.Unit = unit AndAlso f.Thickness = thickness)

            If Not foundMapping Is Nothing Then
                mappedId = foundMapping.Id
                mappedName = foundMapping.Mapped
                isMapped = True
            End If

            Dim d = New MaterialInfo(matid.IntegerValue, material, revitFamily, revitType, className, structuralMaterial, 1, categoryId, categoryName, unit, area, volume, length, mass, pcs, thickness, thicknessIn, isCalculated, False, False, mappedId, mappedName, isMapped, "", elements, elknotes, userClassificationCost, userClassificationValue, elementParameters, materialParameters, " ", lengthft, areaSqFt, volumeCuFt, volumeCuYd)

            ' Unlike GetMaterials merges, this merge also sums Length, LengthFt and Mass, so
            ' mullion lengths add up across a row.
            Dim materialItem = materials.Materials.FirstOrDefault(Function(f) f.Category = categoryName AndAlso f.Class = className AndAlso f.Name = material AndAlso f.Type = revitType AndAlso f.Unit = unit AndAlso f.Thickness = thickness)

            If materialItem Is Nothing Then
                materials.Materials.Add(d)
            Else
                materialItem.Count += 1
                materialItem.Area += d.Area
                materialItem.AreaSqFt += d.AreaSqFt
                materialItem.Volume += d.Volume
                materialItem.VolumeCuFt += d.VolumeCuFt
                materialItem.VolumeCuYd += d.VolumeCuYd
                materialItem.Length += d.Length
                materialItem.LengthFt += d.LengthFt
                materialItem.Pcs += d.Pcs
                materialItem.Mass += d.Mass
                materialItem.Elements.Add(host)
            End If
        Catch ex As Exception
            TaskDialog.Show(ex.Message, "GetCurtainWalls")
        End Try

    End Sub

    ''' <summary>
    ''' Adds an element-named row for an element whose category has no material quantities. Only
    ''' length is measured: the curve length in feet and in metres, left unrounded. Area and volume
    ''' stay 0, so thickness stays 0 and the unit is used as passed in. The id of every row built
    ''' here is 1.
    ''' </summary>
    Sub NoMaterials(elem As Element, doc As Document, unit As String)

        Dim revitFamily As String = "System"
        Dim structuralMaterial As String = ""

        Dim length As Double = 0
        Dim lengthft As Double = 0
        Dim areaSqFt As Double = 0
        Dim volumeCuFt As Double = 0
        Dim volumeCuYd As Double = 0

        Try

            If Not elem.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH) Is Nothing Then
                length = elem.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH).AsDouble * 0.3048
                lengthft = elem.Parameter(BuiltInParameter.CURVE_ELEM_LENGTH).AsDouble
            End If
            Dim itemId As Integer = 1

            Dim className As String = elem.GetType().Name
            Dim materialName As String = elem.Name
            materialName = materialName.Replace("_", "")
            ' The type name starts as the CLR class name and is replaced when a family type or
            ' system type name is found.
            Dim typeName As String = elem.GetType().Name
            Dim categoryName As String = elem.Category.Name
            Dim categoryId As Integer = elem.Category.Id.IntegerValue

            revitFamily = "System"
            structuralMaterial = ""

            Dim famInst As FamilyInstance = TryCast(elem, FamilyInstance)

            If Not famInst Is Nothing Then
                Dim fam As Family = famInst.Symbol.Family
                Dim eltTypeId As ElementId = elem.GetTypeId()
                Dim eltType As ElementType = TryCast(elem.Document.GetElement(eltTypeId), ElementType)
                revitFamily = fam.Name
                typeName = eltType.Name
                structuralMaterial = fam.StructuralMaterialType.ToString
            Else
                Dim systemFamily = GetSystemFamily(elem, doc)
                If Not (systemFamily.Key Is Nothing) Then
                    revitFamily = systemFamily.Key
                    typeName = systemFamily.Value
                End If
            End If

            Dim area As Double = 0
            Dim volume As Double = 0
            Dim mass As Double = 0
            Dim pcs As Integer = 1
            Dim thickness As Double = 0
            Dim thicknessIn As Double = 0
            Dim isCalculated As Boolean = False

            If area > 0 And volume > 0 Then
                thickness = Math.Round(volume / area * 1000, 0)
                thicknessIn = Math.Round(thickness / 25.4, 2)
                isCalculated = True
            End If


            Dim elements = New List(Of Element)
            elements.Add(elem)

            Dim userClassification = ""
            Dim userClassificationValue = ""
            Dim elementParameters As New Dictionary(Of String, String)
            Dim materialParameters = New Dictionary(Of String, String)
            Dim userClassificationCost As Double
            Dim mappedId As String = ""
            Dim mappedName As String = ""
            Dim isMapped As Boolean = False
            Dim foundMapping = userMappings.FirstOrDefault(Function(f) f.Category = categoryName AndAlso f.Class = className AndAlso f.Name = materialName AndAlso f.Type = typeName AndAlso f.Unit = unit AndAlso f.Thickness = thickness)

            If Not foundMapping Is Nothing Then
                mappedId = foundMapping.Id
                mappedName = foundMapping.Mapped
                isMapped = True
            End If


            Dim c2 = New MaterialInfo(itemId, materialName, revitFamily, typeName, className, structuralMaterial, 1, categoryId, categoryName, unit, area, volume, length, mass, pcs, thickness, thicknessIn, isCalculated, False, False, mappedId, mappedName, isMapped, "", elements, userClassification, userClassificationCost, userClassificationValue, elementParameters, materialParameters, " ", lengthft, areaSqFt, volumeCuFt, volumeCuYd)

            ' The merge sums lengths, so a merged row carries the total curve length of its
            ' elements.
            Dim materialItem = materials.Materials.FirstOrDefault(Function(p) p.Category = categoryName AndAlso p.Class = className AndAlso p.Name = materialName AndAlso p.Type = typeName AndAlso p.Unit = unit AndAlso p.Thickness = thickness)

            If materialItem Is Nothing Then
                materials.Materials.Add(c2)
            Else
                materialItem.Count += 1
                materialItem.Area += c2.Area
                materialItem.AreaSqFt += c2.AreaSqFt
                materialItem.Volume += c2.Volume
                materialItem.VolumeCuFt += c2.VolumeCuFt
                materialItem.VolumeCuYd += c2.VolumeCuYd
                materialItem.Length += c2.Length
                materialItem.LengthFt += c2.LengthFt
                materialItem.Pcs += c2.Pcs
                materialItem.Mass += c2.Mass
                materialItem.Elements.Add(elem)
            End If

        Catch ex As Exception
            ' Errors here are shown in a WPF MessageBox, and only this element's row is lost.
            MessageBox.Show(ex.Message, "NoMaterials")
        End Try

    End Sub

    ''' <summary>
    ''' Adds one row per rebar in a host through AddRebar, with Volume as the unit and the bar
    ''' diameter passed as thickness, so bars of different diameters form separate rows. Bar types
    ''' and their materials are looked up in doc.
    ''' </summary>
    Sub GetRebars(host As Element, data As RebarHostData, doc As Document, unit As String, split As Boolean)

        Dim volume As Double
        Dim volumeCuFt As Double
        Dim lengthMeter As Double
        Dim lengthFt As Double
        Dim diameterMm As Double
        Dim diameterIn As Double

        Try
            Dim t As IList(Of Rebar) = data.GetRebarsInHost()
            volume = 0
            volumeCuFt = 0
            lengthMeter = 0
            lengthFt = 0
            diameterMm = 0
            diameterIn = 0

            For Each r As Rebar In t
                Dim barType As RebarBarType = TryCast(doc.GetElement(r.GetTypeId), RebarBarType)
                Dim matId As ElementId = barType.Parameter(BuiltInParameter.REBAR_ELEM_MATERIAL_PARAM).AsElementId
                Dim material As Autodesk.Revit.DB.Material = doc.GetElement(matId)
                Dim materialName As String
                ' A bar type without a material is reported under the name "Rebar".
                If material Is Nothing Then
                    materialName = "Rebar"
                Else
                    materialName = material.Name
                End If
                ' TotalLength is in feet; times 0.3048 gives metres.
                lengthMeter = r.TotalLength * 0.3048
                lengthFt = r.TotalLength
                ' BarDiameter is in feet: times 12 gives inches and times 304.8 gives millimetres.
                ' For example, 0.03937 ft gives 0.47 in and 12 mm.
                diameterIn = barType.BarDiameter * 12
                diameterMm = barType.BarDiameter * 304.8
                ' Bar length in feet times the bar's cross-section (pi times the radius squared,
                ' radius in feet) gives cubic feet, passed on as AddRebar's volumecuft. Example:
                ' 10 ft of bar with a 0.05 ft diameter gives 10 × 3.1416 × 0.025² ≈ 0.0196 cu ft.
                volumeCuFt = r.TotalLength * Math.PI * Math.Pow(barType.BarDiameter * 0.5, 2)
                ' Cubic feet times 0.0283168466 gives cubic metres; 0.0196 cu ft becomes about
                ' 0.00056 m³.
                volume = 0.0283168466 * volumeCuFt
                AddRebar(host, r, doc, materialName, volume, volumeCuFt, lengthMeter, lengthFt, diameterMm, diameterIn, "Volume")
            Next

        Catch ex As Exception
            ' An error stops the remaining bars of this host; the host itself is still processed
            ' by GetMaterials.
            TaskDialog.Show(ex.Message, "GetRebars")
        End Try

    End Sub

    ''' <summary>
    ''' Turns one bar's measured values into a row. The element list holds the host, not the bar,
    ''' and the row id is the bar's element id. thickness and thicknessin carry the bar diameter in
    ''' millimetres and inches.
    ''' </summary>
    Sub AddRebar(host As Element, elem As Element, doc As Document, material As String, volume As Double, volumecuft As Double, length As Double, lengthft As Double, thickness As Double, thicknessin As Double, unit As String)

        Dim revitFamily As String = "System"
        Dim revitType As String = ""
        Dim structuralMaterial As String = ""

        Dim areaSqFt As Double = 0
        Dim volumeCuYd As Double = 0

        Try

            ' Category and class come from the rebar element, so these rows sit under the rebar
            ' category, not under the host's.
            Dim categoryName = elem.Category.Name
            Dim categoryId = elem.Category.Id.IntegerValue

            Dim className = elem.GetType.Name

            Dim famInst As FamilyInstance = TryCast(elem, FamilyInstance)

            If Not famInst Is Nothing Then

                Dim fam As Family = famInst.Symbol.Family
                revitFamily = fam.Name
                Dim eltTypeId As ElementId = elem.GetTypeId()
                Dim eltType As ElementType = TryCast(doc.GetElement(eltTypeId), ElementType)
                revitType = eltType.Name
                structuralMaterial = fam.StructuralMaterialType.ToString
            Else
                Dim systemFamily = GetSystemFamily(elem, doc)
                If Not (systemFamily.Key Is Nothing) Then
                    revitFamily = systemFamily.Key
                    revitType = systemFamily.Value
                End If
            End If

            If structuralMaterial = "" Then
                Try
                    structuralMaterial = GetMaterialType(GetStructuralMaterialFromElement(elem, doc)).ToString
                Catch ex As Exception
                    structuralMaterial = ""
                End Try
            End If

            Dim area As Double = 0
            Dim mass As Double = 0
            Dim pcs As Integer = 1
            ' isCalculated is True because the diameter is used as the thickness.
            Dim isCalculated As Boolean = True

            ' Rounding to whole millimetres and 0.01 in happens before the mapping and merge
            ' lookups, so bars of 12.0 and 12.4 mm share a row.
            thickness = Math.Round(thickness, 0)
            thicknessin = Math.Round(thicknessin, 2)

            Dim userClassification = ""
            Dim userClassificationValue = ""
            Dim elementParameters As New Dictionary(Of String, String)
            Dim materialParameters As New Dictionary(Of String, String)
            Dim elements = New List(Of Element)
            elements.Add(host)
            ' Rebar rows carry zero cost, an empty classification, no area and no cubic yards.
            Dim userClassificationCost As Double
            Dim mappedId As String = ""
            Dim mappedName As String = ""
            Dim isMapped As Boolean = False
            Dim foundMapping = userMappings.FirstOrDefault(Function(f) f.Category = categoryName AndAlso f.Class = className AndAlso f.Name = material AndAlso f.Type = revitType AndAlso f.Unit = unit AndAlso f.Thickness = thickness)

            If Not foundMapping Is Nothing Then
                mappedId = foundMapping.Id
                mappedName = foundMapping.Mapped
                isMapped = True
            End If

            Dim d = New MaterialInfo(elem.Id.IntegerValue, material, revitFamily, revitType, className, structuralMaterial, 1, categoryId, categoryName, unit, area, volume, length, mass, pcs, thickness, thicknessin, isCalculated, False, False, mappedId, mappedName, isMapped, "", elements, userClassification, userClassificationCost, userClassificationValue, elementParameters, materialParameters, " ", lengthft, areaSqFt, volumecuft, volumeCuYd)

            ' The merge sums length and volume, so a merged rebar row totals the bar length and
            ' volume of all its bars.
            Dim materialItem = materials.Materials.FirstOrDefault(Function(p) p.Category = categoryName AndAlso p.Class = className AndAlso p.Name = material AndAlso p.Type = revitType AndAlso p.Unit = unit AndAlso p.Thickness = thickness)

            If materialItem Is Nothing Then
                materials.Materials.Add(d)
            Else
                materialItem.Count += 1
                materialItem.Area += d.Area
                materialItem.Volume += d.Volume
                materialItem.Length += d.Length
                materialItem.LengthFt += d.LengthFt
                materialItem.AreaSqFt += d.AreaSqFt
                materialItem.VolumeCuFt += d.VolumeCuFt
                materialItem.VolumeCuYd += d.VolumeCuYd
                materialItem.Pcs += d.Pcs
                materialItem.Mass += d.Mass
                materialItem.Elements.Add(host)
            End If

        Catch ex As Exception
            TaskDialog.Show(ex.Message, "GetRebars")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the non-type elements of document, followed by those of each selected linked
    ''' document. When selectedPhase is set, the list is rebuilt from document's collector, with a
    ''' phase filter when the phase id is valid.
    ''' </summary>
    Public Function GetElements(document As Document) As List(Of Element)

        Dim _collector = New FilteredElementCollector(document)
        Dim elements As List(Of Element) = Nothing

        elements = TryCast(_collector.WhereElementIsNotElementType().ToElements, List(Of Element))

        ' Elements from each linked document are appended after the host's elements, in link
        ' order.
        For Each linkedDoc As Document In selectedLinkedDocuments
            Dim linkedCollector = New FilteredElementCollector(linkedDoc)
            elements.AddRange(linkedCollector.WhereElementIsNotElementType.ToElements)
        Next


        If Not selectedPhase Is Nothing Then

            If Not selectedPhase.Id.Equals(ElementId.InvalidElementId) Then

                ' Keeps elements whose status in the selected phase is Existing or New; statuses
                ' such as Demolished or Future are left out.
                Dim phaseStatusList = New List(Of ElementOnPhaseStatus) From {ElementOnPhaseStatus.Existing, ElementOnPhaseStatus.[New]}
                Dim filter As ElementPhaseStatusFilter = New ElementPhaseStatusFilter(selectedPhase.Id, phaseStatusList)

                elements = TryCast(_collector.WhereElementIsNotElementType().WherePasses(filter).ToElements, List(Of Element))

            Else

                elements = TryCast(_collector.WhereElementIsNotElementType().ToElements, List(Of Element))

            End If
        End If

        Return elements

    End Function

    ''' <summary>
    ''' Returns the non-type elements of document in the stair railing category. The categories are
    ''' combined with a LogicalOrFilter, so adding a category to the array extends the filter
    ''' without other changes.
    ''' </summary>
    Public Function GetOtherElements(document As Document) As List(Of Element)
        Dim _collector = New FilteredElementCollector(document)

        Dim categories As BuiltInCategory() = {BuiltInCategory.OST_StairsRailing}

        Dim filterCategory As IList(Of ElementFilter) = New List(Of ElementFilter)(categories.Count)
        For Each categoryFil In categories
            filterCategory.Add(New ElementCategoryFilter(categoryFil))
        Next

        Dim categoryFilter = New LogicalOrFilter(filterCategory)
        _collector.WherePasses(categoryFilter)

        Return TryCast(_collector.WhereElementIsNotElementType().ToElements, List(Of Element))
    End Function

    ''' <summary>
    ''' Returns the non-type MEP elements of document: every CableTray, Conduit, Duct or Pipe, plus
    ''' any family instance whose category is in the array. Two array entries are given as raw
    ''' category numbers.
    ''' </summary>
    Public Function GetMepElements(document As Document) As List(Of Element)
        Dim _collector = New FilteredElementCollector(document)

        Dim categories As BuiltInCategory() = {
            BuiltInCategory.OST_CableTray,
            BuiltInCategory.OST_CableTrayFitting,
            CType(-2008150, BuiltInCategory),
            BuiltInCategory.OST_Conduit,
            BuiltInCategory.OST_ConduitFitting,
            BuiltInCategory.OST_DuctCurves,
            BuiltInCategory.OST_DuctFitting,
            BuiltInCategory.OST_DuctTerminal,
            BuiltInCategory.OST_ElectricalEquipment,
            BuiltInCategory.OST_ElectricalFixtures,
            BuiltInCategory.OST_LightingDevices,
            BuiltInCategory.OST_LightingFixtures,
            BuiltInCategory.OST_MechanicalEquipment,
            BuiltInCategory.OST_PipeCurves,
            CType(-2008163, BuiltInCategory),
            BuiltInCategory.OST_PipeFitting,
            BuiltInCategory.OST_PlumbingFixtures,
            BuiltInCategory.OST_SpecialityEquipment,
            BuiltInCategory.OST_Sprinklers
        }

        Dim filterCategory As IList(Of ElementFilter) = New List(Of ElementFilter)(categories.Count)
        For Each categoryFil In categories
            filterCategory.Add(New ElementCategoryFilter(categoryFil))
        Next

        Dim categoryFilter = New LogicalOrFilter(filterCategory)

        ' The class filter limits the category match to family instances, so curve elements reach
        ' the result only through their own class filters below.
        Dim categoryFamilyInstanceFilter As LogicalAndFilter = New LogicalAndFilter(categoryFilter, New ElementClassFilter(GetType(FamilyInstance)))

        Dim mepFilter As IList(Of ElementFilter) = New List(Of ElementFilter)(5)
        mepFilter.Add(New ElementClassFilter(GetType(CableTray)))
        mepFilter.Add(New ElementClassFilter(GetType(Conduit)))
        mepFilter.Add(New ElementClassFilter(GetType(Duct)))
        mepFilter.Add(New ElementClassFilter(GetType(Pipe)))
        mepFilter.Add(categoryFamilyInstanceFilter)

        Dim mepPipeDuctWireFilter As LogicalOrFilter = New LogicalOrFilter(mepFilter)

        _collector.WherePasses(mepPipeDuctWireFilter)

        Return TryCast(_collector.WhereElementIsNotElementType().ToElements, List(Of Element))
    End Function

    ''' <summary>
    ''' Returns True on every path; neither argument is read.
    ''' </summary>
    Public Function Splitted(element As Element, families As List(Of FamilyInfo)) As Boolean
        Try

            Return True

        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns the first parameter, in the order element.Parameters yields them, whose definition
    ''' has the Length parameter type, or Nothing when none does. With several length parameters,
    ''' the choice depends on that iteration order.
    ''' </summary>
    Function FindParameter(element As Element) As Parameter
        For Each parameter As Parameter In element.Parameters
            If parameter.Definition.ParameterType = ParameterType.Length Then
                Return parameter
            End If
        Next

        Return Nothing
    End Function
End Module
