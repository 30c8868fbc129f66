' Colours elements in the active Revit view by result band. For each entry in results.Results, a
' colour is picked from a quintile value. The material in materials.Materials with the same Class
' and Name is then found, and a solid projection fill override is applied to that material's
' elements. IntensityQuintile bands on IntensityQuintile and ImpactQuintile on
' AbsoluteShareQuintile; otherwise the two run the same steps. When the shared resetOverrides flag
' is True, no fill is looked up and each element gets default override settings instead.
Imports Autodesk.Revit.DB
Imports System.Windows.Forms

Module ModColoring
    Public Sub IntensityQuintile(uiapp As Autodesk.Revit.UI.UIApplication)

        Dim uidoc As Autodesk.Revit.UI.UIDocument = uiapp.ActiveUIDocument
        Dim doc As Autodesk.Revit.DB.Document = uidoc.Document
        Dim solidFillId As ElementId = Nothing
        Try
            If resetOverrides = False Then

                ' Every fill pattern is scanned and the last solid one found is kept; if none is
                ' solid, solidFillId stays Nothing.
                Dim fillPatternCollector As IList(Of Element) = New FilteredElementCollector(doc).OfClass(GetType(FillPatternElement)).ToElements()

                For Each HatchNo As Element In fillPatternCollector
                    ' The collector is filtered to FillPatternElement, so this narrowing
                    ' assignment holds for each item.
                    Dim nextFiller As FillPatternElement = HatchNo
                    Dim t2 As FillPattern = nextFiller.GetFillPattern
                    If t2.IsSolidFill = True Then
                        solidFillId = nextFiller.Id
                    End If
                Next

            End If

            For Each res In results.Results
                Dim paintColor As System.Drawing.Color
                ' Only values that convert to 1 through 5 get a band colour, running from
                ' red-orange at 1 to green at 5; any other value, such as 0 or 6, is painted Gray.
                Select Case CInt(res.IntensityQuintile)
                    Case = 1
                        paintColor = System.Drawing.Color.FromArgb(217, 61, 00)
                    Case = 2
                        paintColor = System.Drawing.Color.FromArgb(254, 176, 5)
                    Case = 3
                        paintColor = System.Drawing.Color.FromArgb(213, 247, 7)
                    Case = 4
                        paintColor = System.Drawing.Color.FromArgb(118, 205, 2)
                    Case = 5
                        paintColor = System.Drawing.Color.FromArgb(51, 168, 0)
                    Case Else
                        paintColor = System.Drawing.Color.Gray
                End Select
                ' Material is matched on both Class and Name. A result with no match colours
                ' nothing and the next result is taken.
                Dim correspondingDbMaterial = materials.Materials.FirstOrDefault(Function(p) p.Class = res.Class AndAlso p.Name = res.Material)
                If correspondingDbMaterial Is Nothing Then Continue For
                Dim eles = correspondingDbMaterial.Elements

                ' One transaction per result, so an exception on a later result leaves the earlier
                ' colouring committed and the result's own transaction rolled back.
                Using t = New Transaction(doc)

                    t.Start("ChangeColor")

                    Dim ogs As New OverrideGraphicSettings()

                    ' When resetting, ogs keeps its default settings, so SetElementOverrides
                    ' removes the element's earlier overrides in this view.
                    If resetOverrides = False Then
                        ' Revit's Color takes bytes, so the R, G and B values carry over unchanged
                        ' from the System.Drawing colour and the alpha channel is dropped.
                        Dim revitColor As New Color(paintColor.R, paintColor.G, paintColor.B)
                        ogs.SetProjectionFillColor(revitColor)
                        ogs.SetProjectionFillPatternVisible(True)
                        ' solidFillId is looked up under the same resetOverrides check as this
                        ' block, so it is only read here after the scan above has run.
                        ogs.SetProjectionFillPatternId(solidFillId)
                    End If

                    For Each ele In eles
                        ' Overrides go to doc.ActiveView only; other views of the same elements
                        ' keep their own graphics.
                        doc.ActiveView.SetElementOverrides(ele.Id, ogs)
                    Next

                    t.Commit()
                End Using
            Next

        Catch ex As Exception
            ' The first exception ends the loop, so results after the failing one are not
            ' coloured.
            MessageBox.Show(ex.Message, "IntensityQuintile")
        End Try


    End Sub
    ''' <summary>
    ''' Same steps as IntensityQuintile, with the band taken from AbsoluteShareQuintile; the colours
    ''' and matching rule are identical, so both colourings use one scale.
    ''' </summary>
    Public Sub ImpactQuintile(uiapp As Autodesk.Revit.UI.UIApplication)

        Dim uidoc As Autodesk.Revit.UI.UIDocument = uiapp.ActiveUIDocument
        Dim doc As Document = uidoc.Document
        Dim solidFillId As ElementId = Nothing
        Try
            If resetOverrides = False Then

                Dim fillPatternCollector As IList(Of Element) = New FilteredElementCollector(doc).OfClass(GetType(FillPatternElement)).ToElements()

                For Each HatchNo As Element In fillPatternCollector
                    Dim nextFiller As FillPatternElement = HatchNo
                    Dim t2 As FillPattern = nextFiller.GetFillPattern
                    If t2.IsSolidFill = True Then
                        solidFillId = nextFiller.Id
                    End If
                Next

            End If

            For Each res In results.Results
                Dim paintColor As System.Drawing.Color
                Select Case CInt(res.AbsoluteShareQuintile)
                    Case = 1
                        paintColor = System.Drawing.Color.FromArgb(217, 61, 00)
                    Case = 2
                        paintColor = System.Drawing.Color.FromArgb(254, 176, 5)
                    Case = 3
                        paintColor = System.Drawing.Color.FromArgb(213, 247, 7)
                    Case = 4
                        paintColor = System.Drawing.Color.FromArgb(118, 205, 2)
                    Case = 5
                        paintColor = System.Drawing.Color.FromArgb(51, 168, 0)
                    Case Else
                        paintColor = System.Drawing.Color.Gray
                End Select
                Dim correspondingDbMaterial = materials.Materials.FirstOrDefault(Function(p) p.Class = res.Class AndAlso p.Name = res.Material)
                If correspondingDbMaterial Is Nothing Then Continue For
                Dim eles = correspondingDbMaterial.Elements

                ' As in IntensityQuintile, each result commits in its own transaction, and a
                ' failure rolls back only the current one.
                Using t = New Transaction(doc)

                    t.Start("ChangeColor")

                    Dim ogs As New OverrideGraphicSettings()

                    If resetOverrides = False Then
                        Dim revitColor As New Color(paintColor.R, paintColor.G, paintColor.B)
                        ogs.SetProjectionFillColor(revitColor)
                        ogs.SetProjectionFillPatternVisible(True)
                        ogs.SetProjectionFillPatternId(solidFillId)
                    End If

                    For Each ele In eles
                        doc.ActiveView.SetElementOverrides(ele.Id, ogs)
                    Next

                    t.Commit()
                End Using
            Next

        Catch ex As Exception
            ' The caption names the routine, which tells the two otherwise identical error boxes
            ' apart.
            MessageBox.Show(ex.Message, "ImpactQuintile")
        End Try


    End Sub
End Module
