' Rebuilds the shared phase lookup from the host document and its linked documents, keyed by phase
' name, with a first entry "Consider all" that maps to Nothing.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Module ModPhases


    Public Sub FindPhases(uiapp As UIApplication, uidoc As UIDocument, doc As Document, linked As List(Of Document))
        Dim enumerator As IEnumerator
        Try
            dictPhases = New Dictionary(Of String, Phase)
            dictPhases.Add("Consider all", Nothing)
            enumerator = doc.Phases.GetEnumerator()
            While enumerator.MoveNext()
                Dim phase As Phase = CType(enumerator.Current, Phase)
                ' Host phases use Add, so a repeated name throws and the catch returns with the
                ' dictionary only partly filled.
                dictPhases.Add(phase.Name, phase)
            End While
            For Each l As Document In linked
                Dim enumerator2 As IEnumerator
                enumerator2 = l.Phases.GetEnumerator()
                While enumerator2.MoveNext()
                    Dim phase As Phase = CType(enumerator2.Current, Phase)
                    ' A linked phase is added only when its name is new, so on a name clash the
                    ' host document's Phase object is kept.
                    If Not dictPhases.ContainsKey(phase.Name) Then dictPhases.Add(phase.Name, phase)
                End While
            Next
        Catch ex As Exception
            Return
        End Try
    End Sub

End Module
