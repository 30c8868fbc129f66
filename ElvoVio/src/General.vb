' Holds the data records and collections that back the plug-in's grids, property editors and
' charts, plus a data-source selector that builds each row's unit choices from INI settings.
' Category and family rows raise change notifications for the fields a user edits, and those
' raises also set the scopeChanged flag. That flag is shared with code outside these classes, so
' any edit of Unit, Included, Split or Families marks the scope as changed. The collection classes
' wrap an ObservableCollection created empty in their constructors. The key/value classes are
' immutable once built.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Autodesk.Revit.DB
Imports Syncfusion.WinForms.DataGrid
Imports SeltaDexAPI

''' <summary>
''' Supplies a per-row list of unit choices to a Syncfusion grid column, so each row can offer its
''' own set of units.
''' </summary>
Public Class IniUnitSelector
    Implements IDataSourceSelector

    ''' <summary>
    ''' Reads the row's Id and looks up the "AvailableUnits" value stored under that Id in the INI.
    ''' The result is a new collection on every call, so rows never share a list.
    ''' </summary>
    Private Function GetDataSource(record As Object, dataSource As Object) As IEnumerable Implements IDataSourceSelector.GetDataSource
        ' A grid may ask with no record, for example for a new or empty row, and gets Nothing
        ' instead of a list.
        If record Is Nothing Then
            Return Nothing
        Else
            Dim Un As New ObservableCollection(Of UnitInfo)
            ' The record is expected to be an IniInfo; its integer Id, turned into a string, is
            ' the key passed to the INI lookup.
            Dim id As Integer = TryCast(record, IniInfo).Id

            ' When the lookup returns Nothing, the row falls through to the Else branch and offers
            ' Volume only.
            If ModPublic.ini.GetKeyValue(id.ToString, "AvailableUnits") IsNot Nothing Then
                ' The value is read a second time here rather than kept from the test above, so
                ' both reads must return the same text.
                Dim availableUnits As String = ModPublic.ini.GetKeyValue(id.ToString, "AvailableUnits")

                ' The checks are case-sensitive substring tests, not an exact token parse.
                ' "volume,count" yields Volume then Pieces, while "Volume" matches nothing. A
                ' present value with no lowercase keyword yields an empty list.
                If availableUnits.Contains("volume") = True Then
                    Un.Add(New UnitInfo("Volume"))
                End If
                If availableUnits.Contains("area") = True Then
                    Un.Add(New UnitInfo("Area"))
                End If
                If availableUnits.Contains("length") = True Then
                    Un.Add(New UnitInfo("Length"))
                End If
                ' The INI keyword "count" is shown to the user as "Pieces". The output order is
                ' always Volume, Area, Length, Pieces, whatever order the INI lists them in.
                If availableUnits.Contains("count") = True Then
                    Un.Add(New UnitInfo("Pieces"))
                End If
            Else
                Un.Add(New UnitInfo("Volume"))
            End If


            Return Un
        End If
    End Function
End Class

''' <summary>
''' Plain record for one INI-defined entry: its Id, display name, default unit, the raw
''' available-units text and grouping options.
''' </summary>
Public Class IniInfo
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' This public event is separate from the interface event declared below it. Handlers bound
    ''' through INotifyPropertyChanged attach to the private event, and nothing here raises either
    ''' one.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler
    Private Event INotifyPropertyChanged_PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Has an empty body, and no setter calls it, so edits to an IniInfo never notify a bound view.
    ''' </summary>
    Private Sub RaisePropertyChanged(ByVal name As String)
    End Sub

    Private _id As Integer
    Private _name As String
    Private _defaultunit As String
    Private _availableunits As String
    Private _group As String
    Private _split As Boolean


    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property DefaultUnit As String
        Get
            Return _defaultunit
        End Get
        Set(value As String)
            _defaultunit = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the raw INI text, which IniUnitSelector matches by substring, for example
    ''' "volume,area".
    ''' </summary>
    Public Property AvailableUnits As String
        Get
            Return _availableunits
        End Get
        Set(value As String)
            _availableunits = value
        End Set
    End Property

    Public Property Group As String
        Get
            Return _group
        End Get
        Set(ByVal value As String)
            _group = value
        End Set
    End Property
    Public Property Split As Boolean
        Get
            Return _split
        End Get
        Set(ByVal value As Boolean)
            _split = value
        End Set
    End Property

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Assigns through the properties. Because those setters raise nothing, building an IniInfo has
    ''' no side effects.
    ''' </summary>
    Public Sub New(Id As Integer, Name As String, DefaultUnit As String, AvailableUnits As String, Group As String, Split As Boolean)
        Me.Id = Id
        Me.Name = Name
        Me.DefaultUnit = DefaultUnit
        Me.AvailableUnits = AvailableUnits
        Me.Group = Group
        Me.Split = Split

    End Sub
End Class

''' <summary>
''' Record for one scope row: a category name, its unit and three flags. Like IniInfo, its setters
''' raise no change notifications.
''' </summary>
Public Class ScopeInfo
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' The interface event is the private one on the next line, so subscribers through
    ''' INotifyPropertyChanged never receive this public event.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler
    Private Event INotifyPropertyChanged_PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub RaisePropertyChanged(ByVal name As String)
    End Sub

    Private _category As String
    Private _unit As String
    Private _split As Boolean
    Private _enclosure As Boolean
    Private _completing As Boolean
    Private _systems As Boolean

    Public Property Category As String
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property

    Public Property Unit As String
        Get
            Return _unit
        End Get
        Set(ByVal value As String)
            _unit = value
        End Set
    End Property
    Public Property Split As Boolean
        Get
            Return _split
        End Get
        Set(ByVal value As Boolean)
            _split = value
        End Set
    End Property
    Public Property Enclosure As Boolean
        Get
            Return _enclosure
        End Get
        Set(ByVal value As Boolean)
            _enclosure = value
        End Set
    End Property
    Public Property Completing As Boolean
        Get
            Return _completing
        End Get
        Set(ByVal value As Boolean)
            _completing = value
        End Set
    End Property
    Public Property Systems As Boolean
        Get
            Return _systems
        End Get
        Set(ByVal value As Boolean)
            _systems = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(Category As String, Unit As String, Split As Boolean, Enclosure As Boolean, Completing As Boolean, Systems As Boolean)
        Me.Category = Category
        Me.Unit = Unit
        Me.Split = Split
        Me.Enclosure = Enclosure
        Me.Completing = Completing
        Me.Systems = Systems
    End Sub

End Class

''' <summary>
''' Editable row for one Revit category, holding its unit, inclusion, split option, element count
''' and the families beneath it.
''' </summary>
Public Class CategoryInfo
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the interface event and then sets scopeChanged. Every call marks the scope dirty,
    ''' even when the new value equals the old one.
    ''' </summary>
    Private Sub RaisePropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        scopeChanged = True
    End Sub

    Private _id As Integer
    Private _name As String
    Private _unit As String
    Private _included As Boolean
    Private _split As Boolean
    ''' <summary>
    ''' Set only in the constructor. BuiltInCategory reads it, so a CategoryInfo built with Nothing
    ''' here throws when that property is read.
    ''' </summary>
    Private ReadOnly _category As Category = Nothing
    Private _count As Integer
    Private _families As List(Of FamilyInfo)

    ''' <summary>
    ''' Id, Name and Count change silently. Only Unit, Included, Split and Families notify and set
    ''' scopeChanged.
    ''' </summary>
    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Unit As String
        Get
            Return _unit
        End Get
        Set(ByVal value As String)
            _unit = value
            RaisePropertyChanged("Unit")
        End Set
    End Property
    Public Property Included As Boolean
        Get
            Return _included
        End Get
        Set(ByVal value As Boolean)
            _included = value
            RaisePropertyChanged("Included")
        End Set
    End Property
    Public Property Split As Boolean
        Get
            Return _split
        End Get
        Set(ByVal value As Boolean)
            _split = value
            RaisePropertyChanged("Split")
        End Set
    End Property

    ''' <summary>
    ''' Converts the category's ElementId integer into the BuiltInCategory enum. Built-in categories
    ''' carry negative ids, and those map straight onto enum members.
    ''' </summary>
    Public ReadOnly Property BuiltInCategory As BuiltInCategory
        Get
            Return CType(_category.Id.IntegerValue, BuiltInCategory)
        End Get
    End Property

    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(ByVal value As Integer)
            _count = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing the list notifies. Adding to or removing from the existing List(Of FamilyInfo)
    ''' does not, since List raises no events.
    ''' </summary>
    Public Property Families As List(Of FamilyInfo)
        Get
            Return _families
        End Get
        Set(ByVal value As List(Of FamilyInfo))
            _families = value
            RaisePropertyChanged("Families")
        End Set
    End Property

    ''' <summary>
    ''' Because the constructor goes through the notifying setters, creating a CategoryInfo sets
    ''' scopeChanged to True four times. Code that resets the flag must therefore run after the rows
    ''' are built.
    ''' </summary>
    Public Sub New(category As Category, Id As Integer, Name As String, Unit As String, Included As Boolean, Split As Boolean, Count As Integer, Families As List(Of FamilyInfo))
        _category = category
        Me.Id = Id
        Me.Name = Name
        Me.Unit = Unit
        Me.Included = Included
        Me.Split = Split
        Me.Count = Count
        Me.Families = Families
    End Sub

End Class

''' <summary>
''' One chart point: Material is the x category label and Carbon is the y value.
''' </summary>
Public Class ChartData
    Private xValue As String
    Private yValue As Double

    Property Material As String
        Get
            Return xValue
        End Get
        Set(ByVal value As String)
            xValue = value
        End Set
    End Property
    Property Carbon As Double
        Get
            Return yValue
        End Get
        Set(ByVal value As Double)
            yValue = value
        End Set
    End Property

    Public Sub New(material As String, carbon As Double)
        Me.Material = material
        Me.Carbon = carbon
    End Sub

End Class

''' <summary>
''' Makes a property-grid string field show a drop-down of country names taken from colCountries.
''' </summary>
Public Class Countries
    Inherits StringConverter

    Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
        ' Wraps the list that myList returns. Its items become the choices shown, in the list's
        ' own order.
        Return New StandardValuesCollection(myList)
    End Function

    Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returning True makes the list exclusive, so the editor accepts only the listed values and
    ''' rejects free text.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Private Function myList() As IList
        Return colCountries
    End Function
End Class

''' <summary>
''' Holder for a bindable collection of CacheInfo records, which starts empty.
''' </summary>
Public Class CacheCollection
    Private _Caches As ObservableCollection(Of CacheInfo)
    Public Property Caches() As ObservableCollection(Of CacheInfo)
        Set(ByVal value As ObservableCollection(Of CacheInfo))
            _Caches = value
        End Set
        Get
            Return _Caches
        End Get
    End Property
    Public Sub New()
        _Caches = New ObservableCollection(Of CacheInfo)()
    End Sub
End Class

''' <summary>
''' Holder for a bindable collection of FamilyInfo rows.
''' </summary>
Public Class FamilyCollection
    Private _families As ObservableCollection(Of FamilyInfo)

    Public Property Families() As ObservableCollection(Of FamilyInfo)
        Set(ByVal value As ObservableCollection(Of FamilyInfo))
            _families = value
        End Set
        Get
            Return _families
        End Get
    End Property

    Public Sub New()
        _families = New ObservableCollection(Of FamilyInfo)()
        ' Runs after the collection exists, so anything it adds goes into an empty, non-Nothing
        ' collection.
        GenerateFamilies()
    End Sub

    ''' <summary>
    ''' Has an empty body, so a new FamilyCollection holds no families.
    ''' </summary>
    Private Sub GenerateFamilies()
    End Sub

End Class

''' <summary>
''' Editable row for one family within a category. Its Unit, Included and Split setters follow the
''' same notify-and-mark-changed pattern as CategoryInfo.
''' </summary>
Public Class FamilyInfo
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Also sets the shared scopeChanged flag, so a family edit marks the scope changed just as a
    ''' category edit does.
    ''' </summary>
    Private Sub RaisePropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        scopeChanged = True
    End Sub

    Private _id As Integer
    Private _name As String
    Private _func As String
    Private _split As Boolean
    Private _unit As String
    Private _included As Boolean
    ''' <summary>
    ''' Count, Id, Name and Func are assigned without notification, so a grid bound to them will not
    ''' refresh on change.
    ''' </summary>
    Private _count As Integer

    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Public Property Func As String
        Get
            Return _func
        End Get
        Set(ByVal value As String)
            _func = value
        End Set
    End Property

    Public Property Unit As String
        Get
            Return _unit
        End Get
        Set(ByVal value As String)
            _unit = value
            RaisePropertyChanged("Unit")
        End Set
    End Property
    Public Property Included As Boolean
        Get
            Return _included
        End Get
        Set(ByVal value As Boolean)
            _included = value
            RaisePropertyChanged("Included")
        End Set
    End Property
    Public Property Split As Boolean
        Get
            Return _split
        End Get
        Set(ByVal value As Boolean)
            _split = value
            RaisePropertyChanged("Split")
        End Set
    End Property
    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(ByVal value As Integer)
            _count = value
        End Set
    End Property

    ''' <summary>
    ''' Construction passes through the notifying setters, so each new FamilyInfo sets scopeChanged
    ''' three times.
    ''' </summary>
    Public Sub New(Id As Integer, Name As String, Func As String, Unit As String, Included As Boolean, Split As Boolean, Count As Integer)
        Me.Id = Id
        Me.Name = Name
        Me.Func = Func
        Me.Unit = Unit
        Me.Included = Included
        Me.Split = Split
        Me.Count = Count

    End Sub
End Class

''' <summary>
''' Groups the MaterialInfo items found for one category, together with a count.
''' </summary>
Public Class MaterialsInfo
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Unlike the category and family rows, this raise leaves scopeChanged untouched, so material
    ''' changes never mark the scope dirty.
    ''' </summary>
    Private Sub RaisePropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))

    End Sub

    Private _category As String
    Private _count As Integer
    Private _materials As List(Of MaterialInfo)

    Public Property Category As String
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property
    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(ByVal value As Integer)
            _count = value
        End Set
    End Property
    ''' <summary>
    ''' Only replacing the whole list notifies; Category and Count change silently.
    ''' </summary>
    Public Property Materials As List(Of MaterialInfo)
        Get
            Return _materials
        End Get
        Set(ByVal value As List(Of MaterialInfo))
            _materials = value
            RaisePropertyChanged("Materials")
        End Set
    End Property

    Public Sub New(Category As String, Count As Integer, Materials As List(Of MaterialInfo))
        Me.Category = Category
        Me.Count = Count
        Me.Materials = Materials
    End Sub
End Class

''' <summary>
''' Result row pairing a category name with a count.
''' </summary>
Public Class ResultCategoryInfo
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Handlers attached through INotifyPropertyChanged use the private event, while
    ''' RaisePropertyChanged fires this public one, and no setter calls it.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler
    Private Event INotifyPropertyChanged_PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub RaisePropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Private _categoryid As Integer
    Private _category As String
    Private _count As Integer

    Public Property CategoryId As Integer
        Get
            Return _categoryid
        End Get
        Set(ByVal value As Integer)
            _categoryid = value
        End Set
    End Property
    Public Property Category As String
        Get
            Return _category
        End Get
        Set(ByVal value As String)
            _category = value
        End Set
    End Property
    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(ByVal value As Integer)
            _count = value
        End Set
    End Property

    ''' <summary>
    ''' CategoryId is not among the parameters, so it stays 0 unless assigned afterwards.
    ''' </summary>
    Public Sub New(Category As String, Count As Integer)
        Me.Category = Category
        Me.Count = Count
    End Sub
End Class
''' <summary>
''' The ResultCollection class sits inside this outer class, so callers reach it as
''' ResultCategoryCollection.ResultCollection.
''' </summary>
Public Class ResultCategoryCollection
    ''' <summary>
    ''' Holder for a bindable collection of ResultCategoryInfo rows, created empty.
    ''' </summary>
    Public Class ResultCollection
        Private _resultcategories As ObservableCollection(Of ResultCategoryInfo)
        Public Property ResultCategories() As ObservableCollection(Of ResultCategoryInfo)
            Set(ByVal value As ObservableCollection(Of ResultCategoryInfo))
                _resultcategories = value
            End Set
            Get
                Return _resultcategories
            End Get
        End Property
        Public Sub New()
            _resultcategories = New ObservableCollection(Of ResultCategoryInfo)()

        End Sub
    End Class

End Class

''' <summary>
''' Holder for a bindable collection of MaterialsInfo groups, created empty.
''' </summary>
Public Class MaterialsCollection
    Private _materials As ObservableCollection(Of MaterialsInfo)

    Public Property Materials() As ObservableCollection(Of MaterialsInfo)
        Set(ByVal value As ObservableCollection(Of MaterialsInfo))
            _materials = value
        End Set
        Get
            Return _materials
        End Get
    End Property

    Public Sub New()
        _materials = New ObservableCollection(Of MaterialsInfo)()
    End Sub

End Class


''' <summary>
''' Read-only key/value pair. Both parts are fixed at construction because the properties have no
''' setters.
''' </summary>
Public Class ResourceDomains
    Private _key As String
    Private _value As String

    Public Sub New(Key As String, Value As String)
        _key = Key
        _value = Value
    End Sub

    Public ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property
End Class


''' <summary>
''' Key/value pair with the same immutable shape as ResourceDomains, kept as a separate type.
''' </summary>
Public Class ResourceEpds
    Private _key As String
    Private _value As String

    Public Sub New(Key As String, Value As String)
        _key = Key
        _value = Value
    End Sub

    Public ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property
End Class
