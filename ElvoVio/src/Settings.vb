Imports System.ComponentModel

''' <summary>
''' The options shown in PropertyGridSettings. The grid writes the edited values back into these
''' properties, and PropertyGridSettings_PropertyValueChanged copies them to the module fields and
''' My.Settings. Property names are compared there by PropertyDescriptor.Name, so renaming one
''' breaks that handler.
''' </summary>
<TypeConverter(GetType(PropertySorter))>
Public Class Settings

    ''' <summary>
    ''' The scope as a bit sum: Building 1, Mechanical 2, Plumbing 4, Electrical 8, ExternalAreas 16.
    ''' The change handler reads the scope back from the member names in ToString, so the names
    ''' must contain the words it looks for.
    ''' </summary>
    <Flags>
    Public Enum ScopeFlags
        Building = 1
        Mechanical = 2
        Plumbing = 4
        Electrical = 8
        ExternalAreas = 16
    End Enum

    Private _scope As ScopeFlags
    Private _composite As Boolean
    Private _ignore2d As Boolean
    Private _units As String
    Private _lcadatabase As String
    Private _libraryupdated As Date
    Private _showfamilies As Boolean
    Private _showtypes As Boolean
    Private _showstruct As Boolean
    Private _showuser As Boolean
    Private _unitcost As String
    Private _userclassification As String

    ''' <summary>
    ''' Typed as the enum, so the grid shows member names and e.OldValue.ToString gives the same
    ''' text as Scope.ToString. An Integer bit sum can be assigned directly.
    ''' </summary>
    <Category("Model"), PropertyOrder(1), DisplayName("Scope"), Description("Parts of the model taken into the calculation")> Public Property Scope As ScopeFlags
        Get
            Return _scope
        End Get
        Set(value As ScopeFlags)
            _scope = value
        End Set
    End Property

    <Category("Model"), PropertyOrder(2), DisplayName("Composite objects"), Description("Take composite objects as one item")> Public Property Composite As Boolean
        Get
            Return _composite
        End Get
        Set(value As Boolean)
            _composite = value
        End Set
    End Property

    <Category("Model"), PropertyOrder(3), DisplayName("Ignore 2D objects"), Description("Hide materials without thickness")> Public Property Ignore2d As Boolean
        Get
            Return _ignore2d
        End Get
        Set(value As Boolean)
            _ignore2d = value
        End Set
    End Property

    <Category("Calculation"), PropertyOrder(4), DisplayName("Units"), Description("Metric or imperial units")> Public Property Units As String
        Get
            Return _units
        End Get
        Set(value As String)
            _units = value
        End Set
    End Property

    <Category("Calculation"), PropertyOrder(5), DisplayName("LCA database"), Description("Data domain the resources are filtered by")> Public Property LcaDatabase As String
        Get
            Return _lcadatabase
        End Get
        Set(value As String)
            _lcadatabase = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Date. A short date string assigned to it is converted with the current culture.
    ''' </summary>
    <Category("Calculation"), PropertyOrder(6), DisplayName("Resource library updated")> Public Property LibraryUpdated As Date
        Get
            Return _libraryupdated
        End Get
        Set(value As Date)
            _libraryupdated = value
        End Set
    End Property

    <Category("Materials"), PropertyOrder(7), DisplayName("Show families")> Public Property ShowFamilies As Boolean
        Get
            Return _showfamilies
        End Get
        Set(value As Boolean)
            _showfamilies = value
        End Set
    End Property

    <Category("Materials"), PropertyOrder(8), DisplayName("Show types")> Public Property ShowTypes As Boolean
        Get
            Return _showtypes
        End Get
        Set(value As Boolean)
            _showtypes = value
        End Set
    End Property

    <Category("Materials"), PropertyOrder(9), DisplayName("Show structural material")> Public Property ShowStruct As Boolean
        Get
            Return _showstruct
        End Get
        Set(value As Boolean)
            _showstruct = value
        End Set
    End Property

    <Category("Materials"), PropertyOrder(10), DisplayName("Show user classification")> Public Property ShowUser As Boolean
        Get
            Return _showuser
        End Get
        Set(value As Boolean)
            _showuser = value
        End Set
    End Property

    <Category("Parameters"), PropertyOrder(11), DisplayName("Unit cost parameter"), Description("Name of the parameter holding the unit cost")> Public Property UnitCost As String
        Get
            Return _unitcost
        End Get
        Set(value As String)
            _unitcost = value
        End Set
    End Property

    <Category("Parameters"), PropertyOrder(12), DisplayName("User classification parameter"), Description("Name of the parameter holding the user classification")> Public Property UserClassification As String
        Get
            Return _userclassification
        End Get
        Set(value As String)
            _userclassification = value
        End Set
    End Property

End Class
