''' <summary>
''' Shown when the resource library was updated in the background. The loaded library stays in
''' use until the next start; OK closes it.
''' </summary>
Public Class DiaResources
    Inherits DiaResults

    Public Sub New()
        lblMessage.Text = "The resource library was updated. The new library takes effect at the next start."
        Name = "DiaResources"
        Text = "Resource library"
    End Sub

End Class
