' Collects the categories used in a Revit document and records, for each one, a CategoryInfo
' holding its default unit, inclusion flag, instance count and per-family counts. GetCategories
' draws its elements from three collector functions, keeps the categories those elements use, then
' counts instances in two passes. The first pass counts family-based instances by family name
' through FindFamilyTypes and CountFamilyInstances. The second pass groups every other instance by
' its type name. The code shares module-level state: the scope flags, ini, iniCollection,
' bypassIni and selectedLinkedDocuments, and it fills categories, revitParameters and
' revitParameters2.
#Region "Imports"

Imports System.Windows.Threading
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Electrical
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.DB.Plumbing
Imports Autodesk.Revit.UI

#End Region ' Imports

#Region "Namespace"
#End Region 'Namespace

#Region "MipModules"
Module ModCategories
#End Region ' MipModules

#Region "GetCategories"
    ''' <summary>
    ''' Fills categories.Categories with one CategoryInfo per category found, appending to whatever
    ''' the list already holds. Any exception stops the whole run, shows a dialog with its message
    ''' and clears bypassIni.
    ''' </summary>
    Sub GetCategories(ByVal uidoc As UIDocument, doc As Document)

        Try
            ' Get all Elements (Model and Built-in)
            ' Get Categories that have material quantities in the scope
            Dim quantitiesElements = GetCategoryElements(doc).Where(Function(element) element.Category IsNot Nothing AndAlso element.GetMaterialIds(False).Any)
            ' These Where queries are deferred, so each Any call below runs the filter again over
            ' the full list. Elements without a category are dropped because the lambdas below
            ' dereference element.Category.
            Dim mepElements = GetCategoryMepElements(doc).Where(Function(element) (element.Category IsNot Nothing))
            Dim otherElements = GetCategoryOtherElements(doc).Where(Function(element) (element.Category IsNot Nothing))

            ' Create a list for the categories found
            Dim validCategoryList As New List(Of Category)
            Dim validCategoryNamesList As New List(Of String)
            ' Add Categories that are used by the material quantities
            For Each currentCategory As Category In doc.Settings.Categories
                ' Ids are compared by IntegerValue so that elements from linked documents match
                ' the host's built-in categories.
                If currentCategory.HasMaterialQuantities Then
                    If quantitiesElements.Any(Function(element) element.Category.Id.IntegerValue = currentCategory.Id.IntegerValue) Then
                        validCategoryList.Add(currentCategory)
                        validCategoryNamesList.Add(currentCategory.Name)
                    End If
                End If
            Next
            ' Add Categories that are not already in the list
            For Each currentCategory As Category In doc.Settings.Categories
                ' Later passes skip categories by name, so a category already taken through
                ' material quantities is not added twice.
                If otherElements.Any(Function(element) element.Category.Id.IntegerValue = currentCategory.Id.IntegerValue) Then
                    If Not validCategoryNamesList.Contains(currentCategory.Name) Then
                        validCategoryList.Add(currentCategory)
                        validCategoryNamesList.Add(currentCategory.Name)
                    End If
                End If
            Next
            ' MEP categories are added only when one of the MEP scopes is set; scopeBuilding and
            ' scopeExternal alone do not bring them in.
            If scopeMechanical Or scopePiping Or scopeElectrical Then
                ' Add MEP Categories that are not already in the list
                For Each currentCategory As Category In doc.Settings.Categories
                    If mepElements.Any(Function(element) element.Category.Id.IntegerValue = currentCategory.Id.IntegerValue) Then
                        If Not validCategoryNamesList.Contains(currentCategory.Name) Then
                            validCategoryList.Add(currentCategory)
                        End If
                    End If
                Next
            End If

            ' ToList materializes the deferred query once; every element with materials feeds
            ' GetRevitParameters before GetRevitParameters2 runs.
            For Each item As Element In quantitiesElements.ToList()
                GetRevitParameters(item)
            Next
            GetRevitParameters2()

            ' Every category and family built in this run gets this same flag.
            Dim bypassSettings As Boolean = Not SettingsInfo.Composite

            For Each revitCategory As Category In validCategoryList
                Dim includeInList As Boolean = False
                Dim defaultUnit As String = "Volume"
                Dim categoryId As Integer = revitCategory.Id.IntegerValue
                Dim categoryName As String = revitCategory.Name
                Dim categoryDescription As String = ""

                ' The ini section name is the category id as text; a missing DefaultUnit key keeps
                ' "Volume".
                If ini.GetKeyValue(categoryId.ToString, "DefaultUnit") IsNot Nothing Then
                    defaultUnit = ini.GetKeyValue(categoryId.ToString, "DefaultUnit")
                End If

                ' When bypassIni is set, the ini Included key is ignored and every category starts
                ' as included.
                If Not bypassIni Then
                    If ini.GetKeyValue(categoryId.ToString, "Included") IsNot Nothing Then
                        If ini.GetKeyValue(categoryId.ToString, "Included").ToLower = "true" Then
                            includeInList = True
                        End If
                    End If
                Else
                    includeInList = True
                End If

                Dim familyCount As Integer = 0
                Dim categoryInstanceCount As Integer = 0
                Dim revitFamilies As New List(Of FamilyInfo)
                ' The category id is cast straight to BuiltInCategory so that it can drive the
                ' collectors below.
                Dim cat As BuiltInCategory = CType(categoryId, BuiltInCategory)

                Dim dict As Dictionary(Of String, List(Of FamilySymbol)) = FindFamilyTypes(doc, cat)

                'filter FamilyInstances that match each FamilySymbol by name

                If dict.Count > 0 Then
                    For Each kvP As KeyValuePair(Of String, List(Of FamilySymbol)) In dict
                        ' Counts FamilyInstances of this family name across the whole host
                        ' document, not only within this category and not in linked documents.
                        familyCount = CountFamilyInstances(doc, kvP.Key)
                        categoryInstanceCount += familyCount
                        ' The ini entry is looked up by category name. A missing entry is added
                        ' with defaults so later lookups find it, but adding it changes neither
                        ' defaultUnit nor includeInList for this family.
                        Dim item = iniCollection.FirstOrDefault(Function(p) p.Name = categoryName)
                        If item Is Nothing Then
                            iniCollection.Add(New IniInfo(categoryId, categoryName, "Volume", "count,area,volume", "building", True))
                        Else
                            defaultUnit = item.DefaultUnit
                            ' includeInList is only ever set to True here and never reset, so once
                            ' one family matches a scope the flag stays on for the rest of this
                            ' category.
                            If scopeBuilding And item.Group = "building" Then
                                includeInList = True
                            End If
                            If scopeMechanical And item.Group = "mechanical" Then
                                includeInList = True
                            End If
                            If scopePiping And item.Group = "plumbingAndPiping" Then
                                includeInList = True
                            End If
                            If scopeElectrical And item.Group = "electrical" Then
                                includeInList = True
                            End If
                            If scopeExternal And item.Group = "external" Then
                                includeInList = True
                            End If
                        End If
                        ' Each FamilyInfo takes the defaultUnit and includeInList values as they
                        ' stand at this point in the loop.
                        revitFamilies.Add(New FamilyInfo(categoryId, kvP.Key, categoryDescription, defaultUnit, includeInList, bypassSettings, familyCount))
                    Next
                End If
                ' The second count starts from the family total. For example, 3 instances of
                ' family A and 2 of family B give 5; two further walls of type X raise it to 7,
                ' and revitFamilies ends with A (3), B (2) and X (2).
                Dim categoryInstanceCount2 = categoryInstanceCount
                ' The other instances of the category, as those of system families, are grouped
                ' by type name instead of family name. Family instances counted above by their
                ' family are left out here.
                Dim fiList = (New FilteredElementCollector(doc).OfCategory(cat).WhereElementIsNotElementType).Where(Function(e) Not (TypeOf e Is FamilyInstance AndAlso dict.ContainsKey(CType(e, FamilyInstance).Symbol.Family.Name))).ToList
                For Each item As Element In fiList
                    Dim familyName As String = "Default"
                    Dim familyInfoItem As FamilyInfo
                    ' Any exception while resolving the element's type, as for an element with no
                    ' type, leaves the group name as "Default".
                    Try
                        Dim typeId As ElementId = item.GetTypeId
                        Dim elemType As ElementType = DirectCast(doc.GetElement(typeId), ElementType)
                        familyName = elemType.Name
                    Catch ex As Exception
                        familyName = "Default"
                    End Try

                    ' Only a category named exactly "Walls" gets a description.
                    ' categoryDescription is declared outside this loop, so the last value found
                    ' carries over to later elements of the category.
                    If categoryName = "Walls" Then
                        Dim typeId As ElementId = item.GetTypeId
                        Dim elemType As ElementType = TryCast(doc.GetElement(typeId), ElementType)
                        ' The null-conditional keeps a missing type from throwing and leaves
                        ' wallFunction as Nothing.
                        Dim wallFunction As Parameter = elemType?.Parameter(BuiltInParameter.WALL_FUNCTION_PARAM)
                        ' An empty or missing wall function is stored as "Unclassified" rather
                        ' than left blank.
                        If wallFunction Is Nothing OrElse String.IsNullOrEmpty(wallFunction.AsValueString()) Then categoryDescription = "Unclassified" Else categoryDescription = wallFunction.AsValueString()
                    End If

                    ' This repeats the ini lookup and scope matching of the first pass, so
                    ' includeInList can also be raised by instances that are not family-based.
                    Dim item2 = iniCollection.FirstOrDefault(Function(p) p.Name = categoryName)
                    If item2 Is Nothing Then
                        iniCollection.Add(New IniInfo(categoryId, categoryName, "Volume", "count,area,volume", "building", True))
                    Else
                        defaultUnit = item2.DefaultUnit
                        If scopeBuilding And item2.Group = "building" Then
                            includeInList = True
                        End If
                        If scopeExternal And item2.Group = "external" Then
                            includeInList = True
                        End If
                        If scopeMechanical And item2.Group = "mechanical" Then
                            includeInList = True
                        End If
                        If scopePiping And item2.Group = "plumbingAndPiping" Then
                            includeInList = True
                        End If
                        If scopeElectrical And item2.Group = "electrical" Then
                            includeInList = True
                        End If
                    End If
                    ' Groups are matched by name, so a type name equal to a family name from the
                    ' first pass adds to that family's count. A new group stores the description
                    ' and unit current at its first element.
                    familyInfoItem = revitFamilies.FirstOrDefault(Function(p) p.Name = familyName)
                    If familyInfoItem Is Nothing Then
                        revitFamilies.Add(New FamilyInfo(categoryId, familyName, categoryDescription, defaultUnit, includeInList, bypassSettings, 1))
                    Else
                        familyInfoItem.Count += 1
                    End If
                    categoryInstanceCount2 += 1
                Next
                ' A category is added even when both passes found no instances; its count is then
                ' 0 and its family list is empty.
                categories.Categories.Add(New CategoryInfo(revitCategory, categoryId, categoryName, defaultUnit, includeInList, bypassSettings, categoryInstanceCount2, revitFamilies))
                ' Both lists are sorted after every category; the final order is the same as
                ' sorting them once at the end.
                revitParameters.Sort()
                revitParameters2.Sort()
            Next
            ' bypassIni applies to a single run, so it is cleared after success as well as in the
            ' failure path below.
            bypassIni = False

        Catch ex As Exception
            bypassIni = False
            TaskDialog.Show("GetCategories", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns every non-type element of the document, followed by those of each document in
    ''' selectedLinkedDocuments, all in one list.
    ''' </summary>
    Function GetCategoryElements(ByVal document As Document) As List(Of Element)
        ' Get all elements that are not element types, including the selected linked documents
        Dim collector As New FilteredElementCollector(document)
        Dim elements As List(Of Element) = Nothing
        elements = TryCast(collector.WhereElementIsNotElementType().ToElements, List(Of Element))

        ' Linked elements are appended to the same list, so later category matching treats host
        ' and linked elements alike.
        For Each ld As Document In selectedLinkedDocuments
            collector = New FilteredElementCollector(ld)
            elements.AddRange(collector.WhereElementIsNotElementType.ToElements)
        Next
        Return elements
    End Function
    ''' <summary>
    ''' Returns the non-type elements of the host document that belong to any of the listed
    ''' categories; linked documents are not searched here.
    ''' </summary>
    Function GetCategoryOtherElements(ByVal document As Document) As List(Of Element)
        ' Get elements of other categories in the scope
        Dim collector As New FilteredElementCollector(document)

        ' The array mixes named members with raw ids cast to BuiltInCategory; each entry becomes
        ' its own category filter.
        Dim builtInCategories As BuiltInCategory() = New BuiltInCategory() {
            BuiltInCategory.OST_StairsRailing,
            CType(-2000090, BuiltInCategory),
            CType(-2000173, BuiltInCategory),
            CType(-2000323, BuiltInCategory),
            CType(-2000320, BuiltInCategory),
            CType(-2000322, BuiltInCategory),
            CType(-2000321, BuiltInCategory),
            BuiltInCategory.OST_CurtainWallMullions
        }

        ' The list is created with capacity for one filter per category.
        Dim categoryFilters As IList(Of ElementFilter) = New List(Of ElementFilter)(builtInCategories.Count)
        For Each bic As BuiltInCategory In builtInCategories
            categoryFilters.Add(New ElementCategoryFilter(bic))
        Next

        ' Create a LogicalOrFilter from the ElementFilters.
        Dim filter As New LogicalOrFilter(categoryFilters)

        ' Apply the filter to the elements in the active document
        ' Use shortcut WherePasses method instead of the more verbose AddFilter method
        collector.WherePasses(filter)
        ' WherePasses narrows the collector in place before the element-type exclusion is applied.
        Return TryCast(collector.WhereElementIsNotElementType().ToElements, List(Of Element))

    End Function
    ''' <summary>
    ''' Returns host-document MEP elements, meaning cable trays, conduits, ducts and pipes of any
    ''' category plus family instances in the listed categories.
    ''' </summary>
    Function GetCategoryMepElements(ByVal document As Document) As List(Of Element)
        ' Get MEP elements in the scope
        Dim collector As New FilteredElementCollector(document)

        Dim builtInCategories As BuiltInCategory() = New BuiltInCategory() {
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

        Dim categoryFilters As IList(Of ElementFilter) = New List(Of ElementFilter)(builtInCategories.Count)

        For Each bic As BuiltInCategory In builtInCategories
            categoryFilters.Add(New ElementCategoryFilter(bic))
        Next

        ' Create a LogicalOrFilter from the ElementFilters
        Dim filter As LogicalOrFilter = New LogicalOrFilter(categoryFilters)
        ' Family instances count only when they fall in one of the listed categories.
        Dim familyInstanceFilter As LogicalAndFilter = New LogicalAndFilter(filter, New ElementClassFilter(GetType(FamilyInstance)))

        'Filter to include all pipes, ducts, conduits, and cables, 
        'plus any family instance that is included in the categories in our first filter.
        Dim classFilters As IList(Of ElementFilter) = New List(Of ElementFilter)(5)

        ' These class filters do not depend on the category list, so every cable tray, conduit,
        ' duct and pipe passes whatever its category.
        classFilters.Add(New ElementClassFilter(GetType(CableTray)))
        classFilters.Add(New ElementClassFilter(GetType(Conduit)))
        classFilters.Add(New ElementClassFilter(GetType(Duct)))
        classFilters.Add(New ElementClassFilter(GetType(Pipe)))
        classFilters.Add(familyInstanceFilter)
        ' Create a LogicalOrFilter from the ElementFilters
        Dim finalFilter As LogicalOrFilter = New LogicalOrFilter(classFilters)

        ' Apply the filter to the elements in the active document
        ' Use shortcut WherePasses method instead of the more verbose AddFilter method
        collector.WherePasses(finalFilter)

        ' Filter all elements that are not Element Types
        Return TryCast(collector.WhereElementIsNotElementType().ToElements, List(Of Element))

    End Function
    ''' <summary>
    ''' Maps each family name to the FamilySymbols of that family in the given category. It returns
    ''' an empty dictionary when the category has no loadable family types.
    ''' </summary>
    Function FindFamilyTypes(doc As Document, cat As BuiltInCategory) As Dictionary(Of String, List(Of FamilySymbol))
        'collect all FamilySymbols matching BuiltInCategory, group symbols by parent Family name, create dictionary, key=Family.Name, values FamilySymbol
        Dim fSymbols As IEnumerable(Of FamilySymbol) = (New FilteredElementCollector(doc)) _
            .WherePasses(New ElementClassFilter(GetType(FamilySymbol))).
            WherePasses(New ElementCategoryFilter(cat)).Cast(Of FamilySymbol)()

        ' GroupBy yields one group per family name, so ToDictionary gets no duplicate keys.
        Dim groupedFamilies As IEnumerable(Of IGrouping(Of String, FamilySymbol)) = fSymbols _
            .GroupBy(Function(e) e.Family.Name)

        Return groupedFamilies.
            ToDictionary(Function(e) e.Key, Function(e) e.ToList)
    End Function

    ''' <summary>
    ''' Counts every FamilyInstance in the document whose family name matches exactly and
    ''' case-sensitively, whatever its category.
    ''' </summary>
    Function CountFamilyInstances(doc As Document, familyName As String) As Integer
        'filter collector for FamilyInstances that match the FamilySymbol
        Return (From x As Element In (New FilteredElementCollector(doc)).OfClass(GetType(FamilyInstance)) Where CType(x, FamilyInstance).Symbol.Family.Name.Equals(familyName)).Count
    End Function

#End Region ' GetCategories

#Region "Subs, functions"
#End Region ' Subs, functions

#Region "Old subs, functions"
#End Region ' Old subs, functions

End Module
