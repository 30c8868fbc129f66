' Returns an element's type family name and type name as a key-value pair; on any failure it
' returns Nothing, a pair whose Key and Value are both Nothing.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System
Imports System.Collections.Generic

Module ModSystemMaterials

    Public Function GetSystemFamily(e As Element, doc As Document) As KeyValuePair(Of String, String)
        Try
            Dim typeId As ElementId = e.GetTypeId()
            Dim type As ElementType = DirectCast(e.Document.GetElement(typeId), ElementType)
            Return New KeyValuePair(Of String, String)(type.FamilyName, type.Name)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
End Module
