' Collects the non-blank Value strings of the shared mapto collection. They are packed at the
' start of an array sized to the full collection, so each skipped blank leaves a trailing Nothing
' slot.
Imports Autodesk.Revit.UI
Imports System.Windows

Module ModMapto

    Friend Function GetMaptoFields() As String()

        Dim x As Integer = 0

        Dim collout As String() = Nothing

        Try
            'Resize used array for output
            ReDim Preserve collout(0 To mapto.Count - 1)

            For Each pro As ResourceDomains In mapto
                ' With three entries of which the second is blank, the result is the first and
                ' third values followed by Nothing.
                If pro.Value.Trim <> "" Then
                    collout(x) = pro.Value
                    x = x + 1
                End If
            Next
            Return collout

        Catch ex As Exception
            ' After showing the message, the array is returned as filled so far; it is still
            ' Nothing if sizing failed.
            MessageBox.Show(ex.Message, "GetMaptoFields")
            Return collout
        End Try
    End Function

End Module
