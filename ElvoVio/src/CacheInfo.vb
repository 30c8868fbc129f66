' Holds one row of element data, each property backed by its own field. The fields cover category,
' class, name, type, unit, thickness, id, mapping, Rbv, user class, status and warning. Every
' value is set by the constructor. The setters only store the value and raise no change event, so
' a bound view is not told when a property changes later.
Imports System.ComponentModel
Public Class CacheInfo
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler
    ''' <summary>
    ''' The interface is implemented by this separate private event, not by the public
    ''' PropertyChanged above. Handlers attached through INotifyPropertyChanged are therefore not
    ''' the ones RaisePropertyChanged calls.
    ''' </summary>
    Private Event INotifyPropertyChanged_PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the public PropertyChanged with the given property name; none of the setters in this
    ''' class call it.
    ''' </summary>
    Private Sub RaisePropertyChanged(ByVal name As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))

    End Sub

    Private _category As String
    Public Property Category() As String
        Get
            Return _category
        End Get
        Set(ByVal val As String)
            _category = val
        End Set
    End Property

    Private _class As String
    Public Property [Class]() As String
        Get
            Return _class
        End Get
        Set(ByVal val As String)
            _class = val
        End Set
    End Property

    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal val As String)
            _name = val
        End Set
    End Property

    Private _type As String
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal val As String)
            _type = val
        End Set
    End Property

    Private _unit As String
    Public Property Unit() As String
        Get
            Return _unit
        End Get
        Set(ByVal val As String)
            _unit = val
        End Set
    End Property

    ''' <summary>
    ''' Stored as given with no unit conversion or range check; nothing ties it to the Unit text.
    ''' </summary>
    Private _thickness As Double
    Public Property Thickness() As Double
        Get
            Return _thickness
        End Get
        Set(ByVal val As Double)
            _thickness = val
        End Set
    End Property

    Private _id As String
    Public Property Id() As String
        Get
            Return _id
        End Get
        Set(ByVal val As String)
            _id = val
        End Set
    End Property

    Private _mapped As String
    Public Property Mapped() As String
        Get
            Return _mapped
        End Get
        Set(ByVal val As String)
            _mapped = val
        End Set
    End Property

    Private _rbv As Double
    Public Property Rbv() As Double
        Get
            Return _rbv
        End Get
        Set(ByVal val As Double)
            _rbv = val
        End Set
    End Property

    Private _userclass As String
    Public Property UserClass() As String
        Get
            Return _userclass
        End Get
        Set(ByVal val As String)
            _userclass = val
        End Set
    End Property

    Private _status As String
    Public Property Status() As String
        Get
            Return _status
        End Get
        Set(ByVal val As String)
            _status = val
        End Set
    End Property

    Private _warning As String
    Public Property Warning() As String
        Get
            Return _warning
        End Get
        Set(ByVal val As String)
            _warning = val
        End Set
    End Property

    ''' <summary>
    ''' Assigns each argument through its property setter in parameter order; no value is checked,
    ''' so Nothing strings and any Double are stored as they are.
    ''' </summary>
    Public Sub New(ByVal Category As String, ByVal [Class] As String, ByVal Name As String, ByVal Type As String, ByVal Unit As String, ByVal Thickness As Double, ByVal Id As String, ByVal Mapped As String, ByVal Rbv As Double, ByVal UserClass As String, Status As String, Warning As String)
        Me.Category = Category
        Me.[Class] = [Class]
        Me.Name = Name
        Me.Type = Type
        Me.Unit = Unit
        Me.Thickness = Thickness
        Me.Id = Id
        Me.Mapped = Mapped
        Me.Rbv = Rbv
        Me.UserClass = UserClass
        Me.Status = Status
        Me.Warning = Warning
    End Sub
End Class
