''' <summary>
''' One resource of resource_dump.json. All values are set in the constructor and exposed
''' read-only. The resource's "_id" is read under three names: Id, ResourceId and KbobResourceId.
''' </summary>
Public Class ResourceInfo
    Private _id As String
    Private _resourceitem As String
    Private _domains As List(Of String)
    Private _epd As String
    Private _subtype As String
    Private _country As List(Of String)
    Private _environment As String
    Private _construction As Boolean

    Public Sub New(resid As String, staticFullName As String, dataProperties As List(Of String), epdProgram As String, resourceSubType As String, countries As List(Of String), environmentDataSourceType As String, isMultiPart As Boolean)
        _id = resid
        _resourceitem = staticFullName
        _domains = dataProperties
        _epd = epdProgram
        _subtype = resourceSubType
        _country = countries
        _environment = environmentDataSourceType
        _construction = isMultiPart
    End Sub

    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property ResourceId As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property KbobResourceId As String
        Get
            Return _id
        End Get
    End Property

    ''' <summary>
    ''' The full name shown in the lists and searched by the mapping form.
    ''' </summary>
    Public ReadOnly Property ResourceItem As String
        Get
            Return _resourceitem
        End Get
    End Property

    ''' <summary>
    ''' The data domains ("dataProperties") the resource belongs to, matched against the keys of
    ''' exportedDataDomains.
    ''' </summary>
    Public ReadOnly Property Domains As List(Of String)
        Get
            Return _domains
        End Get
    End Property

    Public ReadOnly Property Epd As String
        Get
            Return _epd
        End Get
    End Property

    Public ReadOnly Property SubType As String
        Get
            Return _subtype
        End Get
    End Property

    ''' <summary>
    ''' Country codes from "areas"; empty when the file gives no list.
    ''' </summary>
    Public ReadOnly Property Country As List(Of String)
        Get
            Return _country
        End Get
    End Property

    ''' <summary>
    ''' The environment data source type; "generic" marks generic data.
    ''' </summary>
    Public ReadOnly Property Environment As String
        Get
            Return _environment
        End Get
    End Property

    ''' <summary>
    ''' True for an assembly (multi-part) dataset.
    ''' </summary>
    Public ReadOnly Property Construction As Boolean
        Get
            Return _construction
        End Get
    End Property

End Class
