' Holds one material row for display and editing: identity, Revit category, quantities, thickness,
' mapping to a resource, cost, classification, two string dictionaries and the Revit elements it
' came from. Only Name and MappedMaterial raise PropertyChanged; every other setter just stores
' its value, so bound views are not told when those change. Setting MappedMaterial to blank or
' whitespace also clears ResourceId and sets scopeChanged before the event fires. The constructor
' assigns through the properties, so the same rule applies to the initial values.
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Autodesk.Revit.DB

Public Class MaterialInfo
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Id and CategoryId are plain integers supplied by the caller; the class does not look them up
    ''' in Revit.
    ''' </summary>
    Private _id As Integer
    Private _name As String
    Private _family As String
    Private _type As String
    Private _class As String
    Private _structuralmaterial As String
    ''' <summary>
    ''' Count and Pcs are separate integers, and neither is derived from the Elements list.
    ''' </summary>
    Private _count As Integer
    Private _categoryid As Integer
    ''' <summary>
    ''' Category is kept as a display string alongside CategoryId, and nothing keeps the two
    ''' consistent.
    ''' </summary>
    Private _category As String
    Private _unit As String
    Private _area As Double
    Private _volume As Double
    Private _length As Double
    Private _mass As Double
    Private _pcs As Integer
    ''' <summary>
    ''' Two thickness values and a validity flag are held side by side; the class does not convert
    ''' between them.
    ''' </summary>
    Private _thickness As Double
    Private _thicknessin As Double
    ''' <summary>
    ''' Stored as given; nothing here checks it against Thickness or ThicknessIn.
    ''' </summary>
    Private _isvalidthickness As Boolean
    Private _structural As Boolean
    Private _composite As Boolean
    Private _resourceid As String
    Private _mappedmaterial As String
    ''' <summary>
    ''' Mapped is independent of MappedMaterial: blanking the mapped material clears ResourceId but
    ''' leaves Mapped as it was.
    ''' </summary>
    Private _mapped As Boolean
    Private _epdnumber As String
    ''' <summary>
    ''' The list is kept by reference, so later changes made through the caller's list show up here.
    ''' </summary>
    Private _elements As List(Of Element)
    Private _comment As String

    ''' <summary>
    ''' UnitCost is stored as given; no total is calculated from it and the quantities.
    ''' </summary>
    Private _unitcost As Double
    Private _userclassification As String
    ''' <summary>
    ''' Both dictionaries are kept by reference, not copied.
    ''' </summary>
    Private _parameters As Dictionary(Of String, String)
    Private _parameters2 As Dictionary(Of String, String)
    ''' <summary>
    ''' MappedIcon is a plain string set independently of Mapped and MappedMaterial.
    ''' </summary>
    Private _mappedicon As String

    ''' <summary>
    ''' These quantities are stored separately from Length, Area and Volume; setting one never
    ''' recalculates another.
    ''' </summary>
    Private _lengthft As Double
    Private _areasqft As Double
    Private _volumecuft As Double
    Private _volumecuyd As Double

    ''' <summary>
    ''' Centralises notification and the one side effect tied to it. For "MappedMaterial" the new
    ''' value is trimmed, and if that leaves an empty string, ResourceId is set to "" and
    ''' scopeChanged to True before any handler runs, so handlers already see the cleared id.
    ''' Example: MappedMaterial = "  " trims to "" and clears ResourceId, while "Concrete" leaves it
    ''' alone.
    ''' </summary>
    Private Sub RaisePropertyChanged(name As String)
        ' MappedMaterial must not be Nothing here, because Trim is called on it.
        If String.Equals(name, "MappedMaterial") AndAlso String.Equals(MappedMaterial.Trim(), "") Then
            ResourceId = ""
            scopeChanged = True
        End If
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Public Property Id As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
            RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Family As String
        Get
            Return _family
        End Get
        Set(value As String)
            _family = value
        End Set
    End Property

    Public Property Type As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

    Public Property [Class] As String
        Get
            Return _class
        End Get
        Set(value As String)
            _class = value
        End Set
    End Property

    Public Property StructuralMaterial As String
        Get
            Return _structuralmaterial
        End Get
        Set(value As String)
            _structuralmaterial = value
        End Set
    End Property

    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(value As Integer)
            _count = value
        End Set
    End Property

    Public Property CategoryId As Integer
        Get
            Return _categoryid
        End Get
        Set(value As Integer)
            _categoryid = value
        End Set
    End Property

    Public Property Category As String
        Get
            Return _category
        End Get
        Set(value As String)
            _category = value
        End Set
    End Property

    Public Property Unit As String
        Get
            Return _unit
        End Get
        Set(value As String)
            _unit = value
        End Set
    End Property

    Public Property Area As Double
        Get
            Return _area
        End Get
        Set(value As Double)
            _area = value
        End Set
    End Property

    Public Property Volume As Double
        Get
            Return _volume
        End Get
        Set(value As Double)
            _volume = value
        End Set
    End Property

    Public Property Length As Double
        Get
            Return _length
        End Get
        Set(value As Double)
            _length = value
        End Set
    End Property

    Public Property Mass As Double
        Get
            Return _mass
        End Get
        Set(value As Double)
            _mass = value
        End Set
    End Property

    Public Property Pcs As Integer
        Get
            Return _pcs
        End Get
        Set(value As Integer)
            _pcs = value
        End Set
    End Property

    Public Property Thickness As Double
        Get
            Return _thickness
        End Get
        Set(value As Double)
            _thickness = value
        End Set
    End Property

    Public Property ThicknessIn As Double
        Get
            Return _thicknessin
        End Get
        Set(value As Double)
            _thicknessin = value
        End Set
    End Property

    Public Property IsValidThickness As Boolean
        Get
            Return _isvalidthickness
        End Get
        Set(value As Boolean)
            _isvalidthickness = value
        End Set
    End Property

    Public Property Structural As Boolean
        Get
            Return _structural
        End Get
        Set(value As Boolean)
            _structural = value
        End Set
    End Property

    Public Property Composite As Boolean
        Get
            Return _composite
        End Get
        Set(value As Boolean)
            _composite = value
        End Set
    End Property

    ''' <summary>
    ''' Setting ResourceId raises no event, including when RaisePropertyChanged clears it, so views
    ''' bound to ResourceId are not told.
    ''' </summary>
    Public Property ResourceId As String
        Get
            Return _resourceid
        End Get
        Set(value As String)
            _resourceid = value
        End Set
    End Property

    Public Property MappedMaterial As String
        Get
            Return _mappedmaterial
        End Get
        Set(value As String)
            _mappedmaterial = value
            ' The value is stored before the call so RaisePropertyChanged tests the new value, not
            ' the old one.
            RaisePropertyChanged("MappedMaterial")
        End Set
    End Property

    Public Property Mapped As Boolean
        Get
            Return _mapped
        End Get
        Set(value As Boolean)
            _mapped = value
        End Set
    End Property

    Public Property EPDNumber As String
        Get
            Return _epdnumber
        End Get
        Set(value As String)
            _epdnumber = value
        End Set
    End Property

    Public Property Elements As List(Of Element)
        Get
            Return _elements
        End Get
        Set(value As List(Of Element))
            _elements = value
        End Set
    End Property

    Public Property Comment As String
        Get
            Return _comment
        End Get
        Set(value As String)
            _comment = value
        End Set
    End Property

    Public Property UnitCost As Double
        Get
            Return _unitcost
        End Get
        Set(value As Double)
            _unitcost = value
        End Set
    End Property

    Public Property UserClassification As String
        Get
            Return _userclassification
        End Get
        Set(value As String)
            _userclassification = value
        End Set
    End Property


    Public Property Parameters As Dictionary(Of String, String)
        Get
            Return _parameters
        End Get
        Set(value As Dictionary(Of String, String))
            _parameters = value
        End Set
    End Property

    Public Property Parameters2 As Dictionary(Of String, String)
        Get
            Return _parameters2
        End Get
        Set(value As Dictionary(Of String, String))
            _parameters2 = value
        End Set
    End Property

    Public Property MappedIcon As String
        Get
            Return _mappedicon
        End Get
        Set(value As String)
            _mappedicon = value
        End Set
    End Property

    Public Property LengthFt As Double
        Get
            Return _lengthft
        End Get
        Set(value As Double)
            _lengthft = value
        End Set
    End Property

    Public Property AreaSqFt As Double
        Get
            Return _areasqft
        End Get
        Set(value As Double)
            _areasqft = value
        End Set
    End Property

    Public Property VolumeCuFt As Double
        Get
            Return _volumecuft
        End Get
        Set(value As Double)
            _volumecuft = value
        End Set
    End Property

    Public Property VolumeCuYd As Double
        Get
            Return _volumecuyd
        End Get
        Set(value As Double)
            _volumecuyd = value
        End Set
    End Property

    ''' <summary>
    ''' Parameters mirror the properties one-for-one and are stored in the order below; the Revit
    ''' elements list and both dictionaries are kept as given.
    ''' </summary>
    Public Sub New(Id As Integer, Name As String, Family As String, Type As String, [Class] As String, StructuralMaterial As String, Count As Integer, CategoryId As Integer, Category As String, Unit As String, Area As Double, Volume As Double, Length As Double, Mass As Double, Pcs As Integer,
                   Thickness As Double, ThicknessIn As Double, IsValidThickness As Boolean,
                   Structural As Boolean, Composite As Boolean, ResourceId As String,
                   MappedMaterial As String, Mapped As Boolean,
                   EPDNumber As String, Elements As List(Of Autodesk.Revit.DB.Element), Comment As String,
                   UnitCost As Double, UserClassification As String, parameters As Dictionary(Of String, String), parameters2 As Dictionary(Of String, String), MappedIcon As String, LengthFt As Double, AreaSqFt As Double, VolumeCuFt As Double, VolumeCuYd As Double)
        ' Most assignments raise nothing because their setters do not notify; Name and
        ' MappedMaterial do fire, but no subscriber can be attached yet.
        Me.Id = Id
        Me.Name = Name
        Me.Class = [Class]
        Me.Family = Family
        Me.Type = Type
        Me.StructuralMaterial = StructuralMaterial
        Me.Count = Count
        Me.CategoryId = CategoryId
        Me.Category = Category
        Me.Unit = Unit
        Me.Area = Area
        Me.Volume = Volume
        Me.Length = Length
        Me.Mass = Mass
        Me.Pcs = Pcs
        Me.Thickness = Thickness
        Me.ThicknessIn = ThicknessIn
        Me.IsValidThickness = IsValidThickness
        Me.Structural = Structural
        Me.Composite = Composite
        Me.ResourceId = ResourceId
        ' ResourceId is assigned on the previous line, so a blank MappedMaterial overwrites it:
        ' passing ResourceId "R1" with MappedMaterial "" leaves ResourceId as "". A Nothing
        ' MappedMaterial would fail in Trim.
        Me.MappedMaterial = MappedMaterial
        Me.Mapped = Mapped
        Me.EPDNumber = EPDNumber
        Me.Elements = Elements
        Me.Comment = Comment
        Me.UnitCost = UnitCost
        Me.UserClassification = UserClassification
        Me.Parameters = parameters
        Me.Parameters2 = parameters2
        Me.MappedIcon = MappedIcon
        Me.LengthFt = LengthFt
        Me.AreaSqFt = AreaSqFt
        Me.VolumeCuFt = VolumeCuFt
        Me.VolumeCuYd = VolumeCuYd
    End Sub


End Class
