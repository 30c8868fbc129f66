' Event handlers of the LCA user control that re-read model data from Revit and recalculate
' results. Each Revit read runs inside RevitTask.RunAsync, which hands the lambda a UIApplication;
' the lambda stores it in RevitUIApplication and calls module routines on the active document. The
' handlers share the materials, categories and results fields: they replace them with empty
' collections before reading, then call Roundtrip for results or Cloud for the cloud calculation.
' The handlers that wrap this work in Try report failures in a message box.
Imports System.Data.SqlTypes
Imports System.Diagnostics.Eventing.Reader
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Visual
Imports Autodesk.Revit.UI
Imports Newtonsoft.Json
Imports Revit.Async
Imports Syncfusion.Runtime.Serialization
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Tools
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Enums
Imports Syncfusion.WinForms.DataGrid.Styles
Imports Syncfusion.WinForms.DataGrid.TableControl
Imports Syncfusion.WinForms.GridCommon.ScrollAxis

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    Private Async Sub TabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl.SelectedIndexChanged
        cbEpd.ShowDropDown()
        closeDropdowns()
        ' Changing tab always clears isolate overrides and unchecks both isolate buttons, so no
        ' isolation carries over between tabs.
        resetIsolateOverrides()
        tsbIsolate.Checked = False
        tsbIsolateMaterials.Checked = False

        ' Branches on the tab's Name, so these strings must match the designer names; any other
        ' tab only gets the reset above.
        Select Case TabControl.SelectedTab.Name
            Case "TabModel"
                PopulateTreeview()

            Case "TabCategories"
                ' Clearing DataSource first makes the grid rebind even when the same Categories
                ' object is assigned again.
                SfDataGrid1.DataSource = Nothing
                SfDataGrid1.DataSource = categories.Categories

            Case "TabMaterials"
                ' Materials are collected on the first visit or after the scope changed; otherwise
                ' the existing collection is kept.
                If materials Is Nothing OrElse scopeChanged Then
                    CollectMaterials()

                End If
            Case "TabResults"
                ' Results are rebuilt only when the scope changed, and the Revit read is awaited
                ' before Roundtrip runs.
                If scopeChanged Then
                    materials = New MaterialCollection

                    Await RevitTask.RunAsync(Sub(app As UIApplication)
                                                 RevitUIApplication = app
                                                 Dim uidoc As UIDocument = app.ActiveUIDocument
                                                 Dim doc As Document = uidoc.Document

                                                 ModMaterials.GetMaterials(uidoc, doc)
                                             End Sub)

                    results = New ResultCollection
                    Roundtrip()

                End If
        End Select
    End Sub

    Private Async Sub tsbResults_Click(sender As Object, e As EventArgs) Handles tsbResults.Click
        Try
            materials = New MaterialCollection
            ' Same sequence as the TabResults case, but it always runs and reports failures in a
            ' message box.
            Await RevitTask.RunAsync(Sub(app As UIApplication)
                                         RevitUIApplication = app
                                         Dim uidoc As UIDocument = app.ActiveUIDocument
                                         Dim doc As Document = uidoc.Document

                                         ModMaterials.GetMaterials(uidoc, doc)
                                     End Sub)

            results = New ResultCollection
            Roundtrip()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Refresh results")
        End Try
    End Sub


    Public Async Sub LCAinCloud(par As Boolean)
        Dim generated As Boolean

        ' #############################################################################
        ' Calculation in Cloud starting point.
        ' #############################################################################
        Try
            categories = New CategoryCollection
            materials = New MaterialCollection

            ' FindPhases receives selectedLinkedDocuments, so it runs after FindLinkedDocuments;
            ' categories and materials are read last.
            Await RevitTask.RunAsync(Sub(app As UIApplication)
                                         RevitUIApplication = app
                                         Dim uidoc As UIDocument = app.ActiveUIDocument
                                         Dim doc As Document = uidoc.Document

                                         ModLinkedDocuments.FindLinkedDocuments(app, uidoc, doc)
                                         ModPhases.FindPhases(app, uidoc, doc, selectedLinkedDocuments)
                                         ModCategories.GetCategories(uidoc, doc)
                                         ModMaterials.GetMaterials(uidoc, doc)

                                     End Sub)

            ' generated stays False when materials is Nothing or empty, so Cloud is skipped and
            ' the user is told to generate materials.
            If materials IsNot Nothing Then
                If materials.Materials.Count > 0 Then
                    generated = True
                    Cloud()
                End If
            End If

            If generated = False Then MessageBox.Show("Please generate materials first", "LCA in Cloud", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "LCAinCloud")
        End Try

    End Sub


    Private Async Sub tsbRefresh_Click(sender As Object, e As EventArgs) Handles tsbRefresh.Click

        Try
            ' With bypassCache set, Revit is not read again and results are recalculated from the
            ' materials already held. Otherwise materials are re-read and SfDataGrid2 is rebound
            ' before Roundtrip.
            If bypassCache Then
                results = New ResultCollection
                Roundtrip()
            Else
                materials = New MaterialCollection

                Await RevitTask.RunAsync(Sub(app As UIApplication)

                                             RevitUIApplication = app
                                             Dim uidoc As UIDocument = app.ActiveUIDocument
                                             Dim doc As Document = uidoc.Document

                                             ModMaterials.GetMaterials(uidoc, doc)

                                         End Sub)

                'new grid
                SfDataGrid2.DataSource = Nothing
                SfDataGrid2.DataSource = materials.Materials
                results = New ResultCollection
                Roundtrip()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Refresh")
        End Try

    End Sub

    ''' <summary>
    ''' Managed layout of the Win32 tree-view TVITEM structure for marshalling to native calls;
    ''' CharSet.Auto makes lpszText marshal as the platform's native string type.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=8, CharSet:=CharSet.Auto)>
    Private Structure TVITEM
        ''' <summary>
        ''' Bit flags telling the native side which of the following members hold valid values.
        ''' </summary>
        Public mask As Integer
        Public hItem As IntPtr
        Public state As Integer
        Public stateMask As Integer
        <MarshalAs(UnmanagedType.LPTStr)>
        Public lpszText As String
        Public cchTextMax As Integer
        Public iImage As Integer
        Public iSelectedImage As Integer
        Public cChildren As Integer
        Public lParam As IntPtr
    End Structure


End Class
