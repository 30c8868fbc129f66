' Holds a bindable list of ResultInfo rows. The constructor creates an empty ObservableCollection
' first, so Results is not Nothing after construction. The public setter can still swap in any
' collection, or Nothing.
Imports System.Collections.ObjectModel
#Region "Namespaces"
Imports System.Data.SqlClient
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
#End Region

Public Class ResultCollection

    Private _results As ObservableCollection(Of ResultInfo)

    Public Property Results() As ObservableCollection(Of ResultInfo)
        Get
            Return _results
        End Get
        Set(value As ObservableCollection(Of ResultInfo))
            _results = value
        End Set
    End Property

    Public Sub New()

        _results = New ObservableCollection(Of ResultInfo)
        GenerateResults()

    End Sub

    Private Sub GenerateResults()

    End Sub

End Class
