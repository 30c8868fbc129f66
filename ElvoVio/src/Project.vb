' Gathers project settings edited in a property grid under the Project category: country, building
' type, gross area and embodied carbon benchmark. PropertySorter on the class shows them in the
' order 1 to 4 set by PropertyOrder. Each of the three string properties takes its conversion, and
' any list of choices, from the converter type named on it.
#Region "Namespaces"
Imports System
Imports System.Data.SqlClient
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports NPOI.XSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports System.ComponentModel
#End Region

<TypeConverter(GetType(PropertySorter))>
Public Class Project

    Private _country As String
    Private _buildingtype As String
    Private _grossarea As Double
    Private _benchmarkname As String

    ''' <summary>
    ''' The setters here store the value as given and do not check it against the converter's
    ''' choices, so code that assigns directly can set any string.
    ''' </summary>
    <TypeConverter(GetType(Countries)), Category("Project"), PropertyOrder(1), DisplayName("Country")> Public Property Country As String
        Get
            Return _country
        End Get
        Set(value As String)
            _country = value
        End Set
    End Property
    <TypeConverter(GetType(BuildingTypes)), Category("Project"), PropertyOrder(2), DisplayName("Building type")> Public Property BuildingType As String
        Get
            Return _buildingtype
        End Get
        Set(value As String)
            _buildingtype = value
        End Set
    End Property
    ''' <summary>
    ''' The value is backed by _grossarea. No range check is made here, so zero or negative areas
    ''' are kept.
    ''' </summary>
    <Category("Project"), PropertyOrder(3), DisplayName("Gross area")> Public Property GrossArea As Double
        Get
            Return _grossarea
        End Get
        Set(value As Double)
            _grossarea = value
        End Set
    End Property
    <TypeConverter(GetType(BenchmarkNames)), Category("Project"), PropertyOrder(4), DisplayName("Embodied carbon benchmark")> Public Property BenchmarkName As String
        Get
            Return _benchmarkname
        End Get
        Set(value As String)
            _benchmarkname = value
        End Set
    End Property

End Class
