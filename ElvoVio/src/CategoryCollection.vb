' Wraps an ObservableCollection of CategoryInfo items for binding. The constructor runs
' GenerateCategories, which adds no items, so the collection starts empty until it is filled or
' replaced through Categories.
Imports System.Collections.ObjectModel

Public Class CategoryCollection

    Private _categories As New ObservableCollection(Of CategoryInfo)

    Public Property Categories As ObservableCollection(Of CategoryInfo)
        Get
            Return _categories
        End Get
        Set(ByVal val As ObservableCollection(Of CategoryInfo))
            _categories = val
        End Set
    End Property

    Public Sub New()
        GenerateCategories()
    End Sub

    Private Sub GenerateCategories()

    End Sub

End Class
