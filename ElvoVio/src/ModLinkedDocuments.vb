' Rebuilds the shared dictLinkedDocuments map from document title to Document, holding only
' documents open in the Revit session that are linked.
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Architecture
Imports System
Imports System.Collections.Generic

Imports Autodesk.Revit.UI.Selection
Imports Microsoft.VisualBasic
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Autodesk.Revit.DB.Events
Imports System.Media

Module ModLinkedDocuments
    Sub FindLinkedDocuments(uiapp As UIApplication, uidoc As UIDocument, doc As Document)
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Try
            ' A new dictionary replaces the old one on each call, so stale entries are dropped; an
            ' exception keeps whatever was added so far and is silently ignored.
            dictLinkedDocuments = New Dictionary(Of String, Document)
            For Each Document As Document In app.Documents
                If Not Document.IsLinked = True Then Continue For
                ' A repeated title keeps the first document of that title.
                If Not dictLinkedDocuments.ContainsKey(Document.Title) Then dictLinkedDocuments.Add(Document.Title, Document)
            Next
        Catch ex As Exception

        End Try
    End Sub

End Module
