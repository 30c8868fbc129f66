Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Seltator
Imports System.Windows.Forms
''' <summary>
''' Copies the names in revitParameters, then those in revitParameters2, into one string array read
''' from shared module state.
''' </summary>
Module ModRevitParameters


    Public Function GetRevitFields() As String()
        Dim counter As Integer = 0
        Dim fields() As String
        fields = Nothing
        Try
            ' ReDim takes the upper bound, so the array holds one slot for each name of both lists.
            ReDim Preserve fields(revitParameters.Count + revitParameters2.Count - 1)

            For Each p As String In revitParameters
                fields(counter) = p
                counter = counter + 1
            Next

            ' counter carries on from the first loop, so with 3 element names the first material
            ' name lands at index 3.
            For Each p As String In revitParameters2
                fields(counter) = p
                counter = counter + 1
            Next


            GetRevitFields = fields
        Catch ex As Exception
            ' If either list is Nothing, Count throws before ReDim, so the message shows and
            ' Nothing is returned.
            Windows.MessageBox.Show(ex.Message, "GetRevitFields")
            GetRevitFields = fields
        End Try
    End Function

End Module
