' Returns the layer structure defined by an element's type, for walls, floors, ceilings and roofs
' only. The element's built-in category chooses which type class to expect. ModElements.GetElement
' uses the result to find the width of each material's layer. Any other category, or a type that
' is not of the expected class, gives Nothing.
Imports Autodesk.Revit.DB

Module ModCompound
    Friend Function GetCompoundStructure(element As Element) As CompoundStructure

        ' The category's integer id is cast to BuiltInCategory so each case can match a built-in
        ' category; a category id that is not one of the four falls to Case Else.
        Select Case CType(element.Category.Id.IntegerValue, BuiltInCategory)
            Case BuiltInCategory.OST_Walls
                Dim elementType As WallType = TryCast(element.Document.GetElement(element.GetTypeId()), WallType)
                ' Each branch returns Nothing rather than failing when the type is missing or of
                ' an unexpected class, so callers must check for Nothing before reading layers.
                If elementType Is Nothing Then Return Nothing
                Return elementType.GetCompoundStructure()
            Case BuiltInCategory.OST_Floors
                Dim elementType As FloorType = TryCast(element.Document.GetElement(element.GetTypeId()), FloorType)
                If elementType Is Nothing Then Return Nothing
                Return elementType.GetCompoundStructure()
            Case BuiltInCategory.OST_Ceilings
                Dim elementType As CeilingType = TryCast(element.Document.GetElement(element.GetTypeId()), CeilingType)
                If elementType Is Nothing Then Return Nothing
                Return elementType.GetCompoundStructure()
            Case BuiltInCategory.OST_Roofs
                Dim elementType As RoofType = TryCast(element.Document.GetElement(element.GetTypeId()), RoofType)
                If elementType Is Nothing Then Return Nothing
                Return elementType.GetCompoundStructure()
            Case Else
                Return Nothing
        End Select

    End Function
End Module
