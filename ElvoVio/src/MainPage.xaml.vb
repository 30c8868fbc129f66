' Supplies the WPF page that Revit hosts as the content of a dockable pane. Its constructor
' creates an external event around an extHandler so that actions started from the page can later
' run when Revit accepts API calls.
Imports System.Windows
Imports Autodesk.Revit.UI

Public Class MainPage
    Implements IDockablePaneProvider

    Private m_targetGuid As Guid

    Private m_position As DockPosition = DockPosition.Bottom
    Private m_left As Integer = 1

    Private m_right As Integer = 1

    Private m_top As Integer = 1

    Private m_bottom As Integer = 1

    Const _url_tbc As String = "http://blog.example"
    Const _url_git As String = "https://code.example/samples/DockableDialog"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        handler = New extHandler()
        ' Raising ExEvent queues the handler for Revit to run, instead of calling the API directly
        ' from a UI event.
        ExEvent = ExternalEvent.Create(handler)
    End Sub

    Public Sub SetupDockablePane(ByVal data As DockablePaneProviderData) Implements IDockablePaneProvider.SetupDockablePane
        ' Revit uses this page instance itself as the pane's content, docked on the right at
        ' first.
        data.FrameworkElement = Me
        data.InitialState = New DockablePaneState()
        data.InitialState.DockPosition = DockPosition.Right
    End Sub

    ''' <summary>
    ''' Overwrites the field defaults, which are bottom docking and 1 for each margin value.
    ''' </summary>
    Public Sub SetInitialDockingParameters(left As Integer, right As Integer, top As Integer, bottom As Integer, ByVal position As DockPosition, ByVal targetGuid As Guid)
        m_position = position
        m_left = left
        m_right = right
        m_top = top
        m_bottom = bottom
        m_targetGuid = targetGuid
    End Sub

    Private Sub ElvoVio_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub
End Class
