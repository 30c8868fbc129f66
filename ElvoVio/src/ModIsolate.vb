' Temporarily isolates elements in the active view, and finds or creates a 3D view by name. Each
' change runs in a transaction that is started only when the document is not already modifiable,
' and committed only when it was started here. The calls therefore work both inside and outside a
' caller's open transaction. HighlightElements clears any existing temporary hide/isolate before
' isolating the new elements, and ResetHighlight does only that clearing.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports System.Linq
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Guid
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis

Module ModIsolate

    Public Function HighlightElements(viewName As String, uiDocument As UIDocument, elements As List(Of Element)) As Boolean
        Dim result As Boolean
        Dim activeView As View = uiDocument.ActiveView

        'Need to disable temporary view modes before applying again.  
        'Otherwise, it throws an InvalidOperationException.  This is
        ' an annoying Revit quirk.
        If (Not activeView.CanEnableTemporaryViewPropertiesMode()) Then
            ' When the view cannot take temporary view properties, nothing is changed and False is
            ' returned.
            result = False
        Else
            Using t As Transaction = New Transaction(uiDocument.Document, "Disable temporary isolate")
                ' When the caller already has a transaction open, the change joins it, and the
                ' caller's commit or rollback decides its fate.
                If Not uiDocument.Document.IsModifiable Then
                    t.Start()
                End If

                activeView.DisableTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate)

                ' A transaction that was never started is not committed here; it is disposed by
                ' the Using block.
                If (t.GetStatus() = TransactionStatus.Started) Then
                    t.Commit()

                End If
            End Using

            Using transact As Transaction = New Transaction(uiDocument.Document, "Temporary isolate elements")
                ' Likewise started and committed here only when no transaction is open.
                If Not uiDocument.Document.IsModifiable Then transact.Start()
                activeView.IsolateElementsTemporary(elements.Select(Function(el) el.Id).ToList())
                If (transact.GetStatus() = TransactionStatus.Started) Then transact.Commit()

            End Using
            ' Refreshing makes the isolation visible at once, before True is returned.
            uiDocument.RefreshActiveView()
            result = True
        End If

        Return result
    End Function

    Public Sub ResetHighlight(uiDocument As UIDocument)
        Dim activeView As View = uiDocument.ActiveView

        Try
            Using t As Transaction = New Transaction(uiDocument.Document, "Disable temporary isolate")
                If Not uiDocument.Document.IsModifiable Then
                    t.Start()
                End If

                activeView.DisableTemporaryViewMode(TemporaryViewMode.TemporaryHideIsolate)

                If (t.GetStatus() = TransactionStatus.Started) Then
                    t.Commit()

                End If
            End Using
        Catch ex As Exception
        End Try

    End Sub

    Public Function GetOrCreate3DView(viewName As String, document As Document) As View3D
        ' First try to retrieve one from the document
        Dim output As View3D = TryCast(New FilteredElementCollector(document).OfClass(GetType(View3D)).FirstOrDefault(Function(x) x.Name = viewName), View3D)

        If output IsNot Nothing Then
            Return output
        Else
            ' The 3D View doesn't exist, so we create one
            Dim viewFamilyTypes = New FilteredElementCollector(document).OfClass(GetType(ViewFamilyType)).Cast(Of ViewFamilyType)()
            ' The first 3D view family type in the document is used for the new view.
            Dim threeDType As ViewFamilyType = viewFamilyTypes.FirstOrDefault(Function(x) x.ViewFamily = ViewFamily.ThreeDimensional)

            Using transact As Transaction = New Transaction(document, "Create 3D view")
                If Not document.IsModifiable Then transact.Start()

                output = View3D.CreateIsometric(document, threeDType.Id)
                ' The eye is at (-1,1,-1) and the up and forward vectors are (0,1,1) and (0,1,-1).
                ' Their dot product is 0 + 1 - 1 = 0, which makes them perpendicular, as a view
                ' orientation needs.
                output.SetOrientation(New ViewOrientation3D(New XYZ(-1, 1, -1), New XYZ(0, 1, 1), New XYZ(0, 1, -1)))
                output.Name = viewName

                If (transact.GetStatus() = TransactionStatus.Started) Then
                    transact.Commit()
                End If
            End Using

            Return output
        End If
    End Function
End Module
