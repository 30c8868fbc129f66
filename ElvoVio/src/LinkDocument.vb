' Models one linked document as a node in a tree, so nested links can be walked from a root. Each
' node carries its name, a load state fixed when it is constructed, editable flags for calculation
' use and modification, and the ElementId of its link type. Children are added by mutating the
' list that LinkedDocuments returns. ChildsList walks that list recursively to flatten the whole
' subtree.
Imports System.Runtime.InteropServices.ComTypes
Imports Autodesk.Revit.DB

Public Class LinkDocument
    Public Sub New(name As String, isLoaded As Boolean)
        _IsLoaded = isLoaded
        _Name = name
    End Sub
    Private _UseInCalculations As Boolean
    Public Property UseInCalculations() As Boolean
        Set(ByVal value As Boolean)
            _UseInCalculations = value
        End Set
        Get
            Return _UseInCalculations
        End Get
    End Property

    Private _Name As [String]
    Public Property Name() As [String]
        Set(ByVal value As [String])
            _Name = value
        End Set
        Get
            Return _Name
        End Get
    End Property

    Private _IsLoaded As Boolean
    ''' <summary>
    ''' Read-only, so the load state can only be set through the constructor.
    ''' </summary>
    Public ReadOnly Property IsLoaded() As Boolean
        Get
            Return _IsLoaded
        End Get
    End Property

    Private _IsModified As Boolean
    Public Property IsModified() As Boolean
        Set(ByVal value As Boolean)
            _IsModified = value
        End Set
        Get
            Return _IsModified
        End Get
    End Property

    Private _RevitLinkType As ElementId
    Public Property RevitLinkType() As ElementId
        Set(ByVal value As ElementId)
            _RevitLinkType = value
        End Set
        Get
            Return _RevitLinkType
        End Get
    End Property

    ''' <summary>
    ''' Created once per node and never replaced, so LinkedDocuments always hands out this same list
    ''' for callers to fill.
    ''' </summary>
    Private _linkedDocuments As List(Of LinkDocument) = New List(Of LinkDocument)

    ''' <summary>
    ''' Returns every descendant in pre-order, each child followed by its own descendants, and
    ''' excludes the node itself. For example, if A has children B and C and B has child D,
    ''' A.ChildsList gives B, D, C. A node reachable through two parents appears once per path.
    ''' </summary>
    Public Function ChildsList() As List(Of LinkDocument)
        Dim childs As List(Of LinkDocument) = New List(Of LinkDocument)

        For Each curLink As LinkDocument In LinkedDocuments
            childs.Add(curLink)
            childs.AddRange(curLink.ChildsList)
        Next

        Return childs
    End Function

    Public ReadOnly Property LinkedDocuments() As List(Of LinkDocument)
        Get
            Return _linkedDocuments
        End Get
    End Property
End Class
