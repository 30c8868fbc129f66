' Supplies the ordering that property grids use for any class marked with PropertySorter.
' GetProperties reads each property's PropertyOrderAttribute into a PropertyOrderPair, sorts the
' pairs, and returns the descriptors rearranged to match the sorted names.
' PropertyOrderPair.CompareTo ranks by order number first and by name second.
#Region "Namespaces"
Imports System
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
#End Region

Public Class PropertySorter
    Inherits ExpandableObjectConverter
    Public Sub New()
    End Sub

    Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns every property, not only the ordered ones; the attributes filter is passed straight
    ''' to TypeDescriptor.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes)
        Dim sortedList As New ArrayList()
        For Each prop As PropertyDescriptor In props
            Dim attr As Attribute = prop.Attributes(GetType(PropertyOrderAttribute))
            If attr IsNot Nothing Then
                Dim poa As PropertyOrderAttribute = CType(attr, PropertyOrderAttribute)
                sortedList.Add(New PropertyOrderPair(prop.Name, poa.Order))
            Else
                ' Properties without the attribute get order 0, so they sort ahead of any marked 1
                ' or higher and fall in alphabetical order among themselves.
                sortedList.Add(New PropertyOrderPair(prop.Name, 0))
            End If
        Next

        ',propertyname is the 'key' and order is the 'value';
        sortedList.Sort()

        Dim propertyNames As New ArrayList()
        For Each pair As PropertyOrderPair In sortedList
            propertyNames.Add(pair.Name)
        Next
        ' Sorting with an array of names puts those descriptors in that sequence; for Login this
        ' gives UserName (order 1) and then Password (order 2).
        Return props.Sort(CType(propertyNames.ToArray(GetType(String)), String()))
    End Function
End Class
'---- Basic PropertyOrderAttribute Class ----
<AttributeUsage(AttributeTargets.Property)> _
Public Class PropertyOrderAttribute
    Inherits Attribute
    Private _order As Integer

    ' Constructor.
    Public Sub New(ByVal order As Integer)
        _order = order
    End Sub

    Public ReadOnly Property Order() As Integer
        Get
            Return _order
        End Get
    End Property
End Class

'---- This is the class that helps sort the property names----

Public Class PropertyOrderPair
    Implements IComparable
    Private _order As Integer
    Private _name As String

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public Sub New(ByVal name As String, ByVal order As Integer)
        _order = order
        _name = name
    End Sub

    ''' <summary>
    ''' Equal orders fall back to String.Compare on the names. Otherwise the lower order comes
    ''' first, so order 1 compared with order 3 returns -1. The cast fails if obj is not a
    ''' PropertyOrderPair.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer _
        Implements IComparable.CompareTo
        Dim pair As PropertyOrderPair = CType(obj, PropertyOrderPair)
        If pair._order = _order Then
            Return String.Compare(_name, pair._name)
        ElseIf pair._order > _order Then
            Return -1
        End If
        Return 1
    End Function
End Class
