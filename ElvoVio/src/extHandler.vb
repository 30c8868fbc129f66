' Runs requested actions inside Revit's external-event callback. Callers set the shared
' intEventFunction code before raising the event. Execute reads that code, dispatches to the
' matching routine, and sets the shared intEventExecuted flag so callers can tell whether the
' action finished. It also stores the active UIApplication in RevitUIApplication.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports System.Runtime.InteropServices

Public Class extHandler
    Implements IExternalEventHandler

    <DllImport("user32.dll", EntryPoint:="GetForegroundWindow")>
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function
    <DllImport("user32.dll", EntryPoint:="SetForegroundWindow")>
    Private Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean
    End Function

    Public Sub Execute(ByVal app As UIApplication) Implements IExternalEventHandler.Execute

        RevitUIApplication = app
        Dim uidoc As UIDocument = app.ActiveUIDocument
        ' With no project open there is no active document, and doc is Nothing.
        Dim doc As Document = uidoc?.Document

        SetForegroundWindow(GetForegroundWindow())

        Try

            ' The flag is cleared first and set only after a case's calls return, so it stays
            ' False for code 4, for unlisted codes and for any call that throws into the catch.
            intEventExecuted = False

            Select Case intEventFunction

                Case 0
                    intEventExecuted = True

                Case 1

                    FindLinkedDocuments(app, uidoc, doc)
                    ' FindPhases receives selectedLinkedDocuments only after FindLinkedDocuments
                    ' has run. The flag is set before ContinueExternal, so it reads True even if
                    ' that call fails.
                    FindPhases(app, uidoc, doc, selectedLinkedDocuments)
                    GetCategories(uidoc, doc)
                    intEventExecuted = True
                    Dim lca As New ucLCA
                    lca.ContinueExternal()

                Case 2
                    GetCategories(uidoc, doc)
                    intEventExecuted = True
                Case 3
                    GetMaterials(uidoc, doc)
                    intEventExecuted = True
                Case 5
                    FindLinkedDocuments(app, uidoc, doc)
                    intEventExecuted = True
                Case 6

                    ' Highlighting runs only when resetOverrides is False and selectedElements
                    ' holds at least one element; when resetOverrides is True, the highlighting is
                    ' cleared instead.
                    If Not resetOverrides Then
                        If Not selectedElements Is Nothing Then
                            If selectedElements.Count > 0 Then
                                HighlightElements("Materials", uidoc, selectedElements)
                            End If
                        End If
                    Else
                        ResetHighlight(uidoc)
                    End If
                    intEventExecuted = True

                Case 7
                    IntensityQuintile(app)
                    intEventExecuted = True
                Case 8
                    ImpactQuintile(app)
                    intEventExecuted = True

                Case 91
                    GetElement(uidoc, doc)
                    intEventExecuted = True
                Case 92
                    ClearSelection(uidoc, doc)
                    intEventExecuted = True
                Case 4

                Case Else

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ExtHandlerExecute")
        End Try

    End Sub

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return "External Event Example"
    End Function

End Class
