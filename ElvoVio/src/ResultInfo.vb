''' <summary>
''' Carries one result row: an id, names for material, category, family, type and class, numeric
''' results (absolute, by volume, percent of total), two quintile values, a warning, and mapping
''' fields such as resource id, mapped material and icon. Only MappedMaterial and Composite raise
''' PropertyChanged when set, so a bound view refreshes for changes to those two and not for the
''' others. The constructor assigns every value through the public setters, which also fires those
''' two notifications, though no handler can be attached yet at that point. Every setter stores its
''' value without a range check.
''' </summary>
Public Class ResultInfo
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub RaisePropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(name))
    End Sub

    Private _id As Integer
    Private _material As String
    Private _category As String
    Private _family As String
    Private _type As String
    Private _class As String
    Private _resultabsolute As Double
    Private _resultbyvolume As Double
    Private _percentoftotal As Double
    Private _intensityquintile As Double
    Private _absolutesharequintile As Double
    Private _warning As String
    Private _resourceid As String
    Private _mappedmaterial As String
    Private _composite As Boolean
    Private _userclass As String
    Private _mappedicon As String
    Private _thickness As Double

    Public Property Id() As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

    Public Property Material() As String
        Get
            Return _material
        End Get
        Set(value As String)
            _material = value
        End Set
    End Property

    Public Property [Class]() As String
        Get
            Return _class
        End Get
        Set(value As String)
            _class = value
        End Set
    End Property

    Public Property Category() As String
        Get
            Return _category
        End Get
        Set(value As String)
            _category = value
        End Set
    End Property

    Public Property Family() As String
        Get
            Return _family
        End Get
        Set(value As String)
            _family = value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

    Public Property ResultAbsolute() As Double
        Get
            Return _resultabsolute
        End Get
        Set(value As Double)
            _resultabsolute = value
        End Set
    End Property

    Public Property ResultByVolume() As Double
        Get
            Return _resultbyvolume
        End Get
        Set(value As Double)
            _resultbyvolume = value
        End Set
    End Property

    Public Property PercentOfTotal() As Double
        Get
            Return _percentoftotal
        End Get
        Set(value As Double)
            _percentoftotal = value
        End Set
    End Property

    Public Property IntensityQuintile() As Double
        Get
            Return _intensityquintile
        End Get
        Set(value As Double)
            _intensityquintile = value
        End Set
    End Property

    Public Property AbsoluteShareQuintile() As Double
        Get
            Return _absolutesharequintile
        End Get
        Set(value As Double)
            _absolutesharequintile = value
        End Set
    End Property

    Public Property Warning() As String
        Get
            Return _warning
        End Get
        Set(value As String)
            _warning = value
        End Set
    End Property

    Public Property ResourceId() As String
        Get
            Return _resourceid
        End Get
        Set(value As String)
            _resourceid = value
        End Set
    End Property

    Public Property MappedMaterial() As String
        Get
            Return _mappedmaterial
        End Get
        Set(value As String)
            _mappedmaterial = value
            RaisePropertyChanged("MappedMaterial")
        End Set
    End Property

    Public Property Composite() As Boolean
        Get
            Return _composite
        End Get
        Set(value As Boolean)
            _composite = value
            RaisePropertyChanged("Composite")
        End Set
    End Property

    Public Property UserClass() As String
        Get
            Return _userclass
        End Get
        Set(value As String)
            _userclass = value
        End Set
    End Property

    Public Property MappedIcon() As String
        Get
            Return _mappedicon
        End Get
        Set(value As String)
            _mappedicon = value
        End Set
    End Property

    Public Property Thickness() As Double
        Get
            Return _thickness
        End Get
        Set(value As Double)
            _thickness = value
        End Set
    End Property

    Public Sub New(ByVal Id As Integer, ByVal Material As String, ByVal Category As String, ByVal Family As String, ByVal Type As String, ByVal [Class] As String,
                   ByVal ResultAbsolute As Double, ByVal ResultByVolume As Double, ByVal PercentOfTotal As Double, ByVal IntensityQuintile As Double, ByVal AbsoluteShareQuintile As Double, ByVal Warning As String, ByVal ResourceId As String, ByVal MappedMaterial As String, ByVal Composite As Boolean, ByVal UserClass As String, ByVal MappedIcon As String, ByVal Thickness As Double)

        Me.Id = Id
        Me.Material = Material
        Me.Category = Category
        Me.Family = Family
        Me.Type = Type
        Me.[Class] = [Class]
        Me.ResultAbsolute = ResultAbsolute
        Me.ResultByVolume = ResultByVolume
        Me.PercentOfTotal = PercentOfTotal
        Me.IntensityQuintile = IntensityQuintile
        Me.AbsoluteShareQuintile = AbsoluteShareQuintile
        Me.Warning = Warning
        Me.ResourceId = ResourceId
        Me.MappedMaterial = MappedMaterial
        Me.Composite = Composite
        Me.UserClass = UserClass
        Me.MappedIcon = MappedIcon
        Me.Thickness = Thickness

    End Sub

End Class
