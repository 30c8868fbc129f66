' Wraps an ObservableCollection of MaterialInfo, created empty in the constructor, so adding or
' removing items notifies bound views; replacing the whole collection through Materials raises no
' notification.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Autodesk.Revit.DB

Public Class MaterialCollection

    Private _materials As ObservableCollection(Of MaterialInfo)

    Public Property Materials As ObservableCollection(Of MaterialInfo)
        Get
            Return _materials
        End Get
        Set(value As ObservableCollection(Of MaterialInfo))
            _materials = value
        End Set
    End Property

    Public Sub New()
        _materials = New ObservableCollection(Of MaterialInfo)
    End Sub

    Private Sub GenerateMaterials()

    End Sub
End Class
