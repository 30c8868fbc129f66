' Creates one shared LoadedData on the first read of Instance, and its constructor fills three
' lookups that map each value of Units and RequeredProperties to the text GetName returns for it.
' The dictionaries are built only once, and the properties hand out those same instances. Any
' caller that adds or removes entries therefore changes them for every later reader.
Imports System.Collections.Generic
Imports System.Linq

Public Class LoadedData
    Private ReadOnly _quantityUnits As Dictionary(Of Units, String)
    Private ReadOnly _materialUnits As Dictionary(Of Units, String)
    Private ReadOnly _requeredParameters As Dictionary(Of RequeredProperties, String)
    Private Shared _instance As LoadedData = Nothing

    Private Sub New()
        _quantityUnits = New Dictionary(Of Units, String)()
        _materialUnits = New Dictionary(Of Units, String)()
        _requeredParameters = New Dictionary(Of RequeredProperties, String)()
        ' Each enum value appears once in GetValues, so Add never meets a duplicate key while the
        ' lookups are filled.
        For Each unit As Units In [Enum].GetValues(GetType(Units)).OfType(Of Units)()

            ' skip is left out of QuantityUnits but kept in MaterialUnits, so QuantityUnits has 3
            ' entries and MaterialUnits 4.
            If unit <> Units.skip Then
                ' The constructor writes through the read-only properties, which return the same
                ' dictionaries as the fields, so this fills _quantityUnits.
                QuantityUnits.Add(unit, GetName(unit))
            End If

            MaterialUnits.Add(unit, GetName(unit))
        Next

        For Each item As RequeredProperties In [Enum].GetValues(GetType(RequeredProperties)).OfType(Of RequeredProperties)()
            RequeredParameters.Add(item, GetName(item))
        Next
    End Sub

    Public Shared ReadOnly Property Instance() As LoadedData
        Get
            ' Only the first read builds the object; later reads return that same instance with
            ' its already filled dictionaries.
            If _instance Is Nothing Then
                _instance = New LoadedData()
            End If
            Return _instance
        End Get
    End Property

    Public ReadOnly Property QuantityUnits() As Dictionary(Of Units, String)
        Get
            Return _quantityUnits
        End Get
    End Property

    Public ReadOnly Property MaterialUnits() As Dictionary(Of Units, String)
        Get
            Return _materialUnits
        End Get
    End Property

    Public ReadOnly Property RequeredParameters() As Dictionary(Of RequeredProperties, String)
        Get
            Return _requeredParameters
        End Get
    End Property
End Class
