' Revit external application that builds a ribbon panel with three large buttons, each bound to a
' command class in this same assembly, and hooks application, document and dockable-pane events.
' Once Revit finishes initializing, a dockable pane hosting MainPage is registered under a fixed
' GUID. That pane is shown or hidden on each document open from a saved setting, and the setting
' is rewritten whenever the pane's visibility changes, so the choice persists across sessions.
' Handlers share module-level state (curModel, PluginVisible, scopeChanged, unitOpened, dpid) and
' pass document changes to fresh ucLCA instances. A separate availability class enables a command
' only while no document is active.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Media.Imaging
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports System.Windows

''' <summary>
''' Entry point loaded by Revit; OnStartup runs before any document event it subscribes to can fire.
''' </summary>
Class Ribbon
    Implements IExternalApplication

    ''' <summary>
    ''' Kept from OnStartup so the event handlers can register and look up the dockable pane later.
    ''' </summary>
    Public uiapp As UIControlledApplication

    Public Function OnStartup(app As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
        ' The panel call below passes the same tab name, which is what places the panel on this
        ' tab.
        app.CreateRibbonTab("SeltaDex")

        Dim ribbonPanel = app.CreateRibbonPanel("SeltaDex", "SeltaDex")

        ' Every button pairs this path with a full class name, so Revit loads each command from
        ' this DLL when the button is pressed.
        Dim thisAssemblyPath = Assembly.GetExecutingAssembly().Location

        Dim buttonData = New PushButtonData("OpenLCA", "LCA in Revit", thisAssemblyPath, "ElvoVio.ShowDockableWindow")

        ' LargeImage needs a WPF ImageSource, so the resource bitmap is converted first.
        buttonData.LargeImage = BitmapToImageSource(My.Resources.LCA)
        buttonData.ToolTip = "Review, filter and assign your materials in Revit for your accurate, LEED-, BREEAM- and standards-compliant Life-Cycle Assessments with SeltaDex. You can also add supplementary data not included in your model on the cloud easily"

        Dim cloudButtonData = New PushButtonData("Cloud", "LCA in Cloud", thisAssemblyPath, "ElvoVio.ShowCloud")
        cloudButtonData.LargeImage = BitmapToImageSource(My.Resources.cloud)
        cloudButtonData.ToolTip = "Send material quantities to SeltaDex and do run LCA easily on the cloud. Filter, edit or disambiguate materials on the cloud. You can also use this to send the data to another user with their Send Me Data from BIM capability (requires the corresponding license from receiving user). Export quantities based on the last selected scope"

        Dim helpButtonData = New PushButtonData("Help", "Help", thisAssemblyPath, "ElvoVio.ShowHelp")
        helpButtonData.LargeImage = BitmapToImageSource(My.Resources.help)
        Dim contextHelp As ContextualHelp = New ContextualHelp(ContextualHelpType.Url, "https://support.example/integrations/")
        helpButtonData.SetContextualHelp(contextHelp)
        helpButtonData.ToolTip = "Access SeltaDex online support library and contact customer support"


        ' Buttons appear in the order they are added.
        ribbonPanel.AddItem(buttonData)
        ribbonPanel.AddItem(cloudButtonData)
        ribbonPanel.AddItem(helpButtonData)

        ''OWN PANEL FOR MY APPLICATION
        Dim page As MainPage = New MainPage()

        ' Stored before the handlers are attached, because several handlers read uiapp.
        uiapp = app

        idling = False

        AddHandler uiapp.ControlledApplication.ApplicationInitialized, AddressOf OnApplicationInitialized
        AddHandler uiapp.ControlledApplication.DocumentOpened, AddressOf OnDocumentOpened
        AddHandler uiapp.ControlledApplication.DocumentChanged, AddressOf OnDocumentChanged
        AddHandler uiapp.ControlledApplication.DocumentClosing, AddressOf OnDocumentClosing
        AddHandler uiapp.ViewActivated, AddressOf OnViewActivated
        AddHandler uiapp.DockableFrameFocusChanged, AddressOf OnDockableFrameFocusChanged
        AddHandler uiapp.DockableFrameVisibilityChanged, AddressOf OnDockableFrameVisibilityChanged
        AddHandler uiapp.ApplicationClosing, AddressOf OnApplicationClosing
        AddHandler uiapp.Idling, AddressOf OnIdling

        ' Runs while still in a Revit API context during startup.
        Revit.Async.RevitTask.Initialize()

        Return Result.Succeeded

    End Function

    ''' <summary>
    ''' Encodes to PNG in memory and rewinds to position 0 so the decoder reads from the start.
    ''' OnLoad makes EndInit decode the whole image, so it stays usable after Using disposes the
    ''' stream.
    ''' </summary>
    Private Function BitmapToImageSource(bitmap As System.Drawing.Bitmap) As BitmapImage
        Using memory As New MemoryStream()
            bitmap.Save(memory, System.Drawing.Imaging.ImageFormat.Png)
            memory.Position = 0

            Dim bitmapimage As New BitmapImage()
            bitmapimage.BeginInit()
            bitmapimage.StreamSource = memory
            bitmapimage.CacheOption = BitmapCacheOption.OnLoad
            bitmapimage.EndInit()

            Return bitmapimage
        End Using
    End Function

    ''' <summary>
    ''' Saves only when the categories collection exists and is non-empty. Any exception is
    ''' swallowed, so shutdown still reports Succeeded.
    ''' </summary>
    Public Function OnShutdown(app As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
        Try
            If categories.Categories IsNot Nothing Then
                If categories.Categories.Count > 0 Then
                    Dim vm As New ucLCA
                    vm.SaveIni()
                End If
            End If
        Catch ex As Exception

        End Try

        Return Result.Succeeded

    End Function

    Private Sub OnApplicationInitialized(sender As Object, e As ApplicationInitializedEventArgs)
        ' The pane opens docked on the right on first use.
        Dim paneProviderData As DockablePaneProviderData = New DockablePaneProviderData
        Try
            Dim page As MainPage = New MainPage()
            paneProviderData.EditorInteraction = New EditorInteraction(EditorInteractionType.KeepAlive)
            paneProviderData.FrameworkElement = page
            paneProviderData.InitialState = New DockablePaneState()
            paneProviderData.InitialState.DockPosition = DockPosition.Right

            ' This GUID must match the ones in OnDocumentOpened and
            ' OnDockableFrameVisibilityChanged, or those handlers will address a different pane.
            dpid = New DockablePaneId(New Guid("72829CEC-8635-4B70-833D-C88D6481713D"))
            ' If registration throws, the error is ignored and no pane exists, so the
            ' GetDockablePane call in OnDocumentOpened cannot find it.
            uiapp.RegisterDockablePane(dpid, "SeltaDex by Seltator Ltd " + Chr(169) + " 2021", page)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnApplicationClosing(sender As Object, e As ApplicationClosingEventArgs)

    End Sub

    Private Sub OnDocumentOpened(sender As Object, e As DocumentOpenedEventArgs)
        ' Records the opened document's file name without folder or extension.
        curModel = System.IO.Path.GetFileNameWithoutExtension(e.Document.PathName)
        Dim id = New DockablePaneId(New Guid("72829CEC-8635-4B70-833D-C88D6481713D"))
        'IF THE PLUGIN WAS LAST OPEN. SHOW THE DOCKABLE PANE AGAIN

        Dim pane = uiapp.GetDockablePane(id)
        ' pluginstartup is written by OnDockableFrameVisibilityChanged, so the pane reopens in the
        ' state the user last left it.
        If My.Settings.pluginstartup = True Then
            pane.Show()
            PluginVisible = True
        Else
            pane.Hide()
            PluginVisible = False
        End If
        ' Set on every document open, whatever the pane state.
        scopeChanged = True
    End Sub

    Private Sub OnDocumentChanged(sender As Object, e As DocumentChangedEventArgs)
        ' Only the counts are passed on, not the element ids themselves.
        Dim addedElemsCount As Int32 = e.GetAddedElementIds().Count
        Dim deletedElemsCount As Int32 = e.GetDeletedElementIds().Count
        Dim modifiedElemsCount As Int32 = e.GetModifiedElementIds().Count

        ' A new ucLCA is created per event, so nothing held in this local instance carries over
        ' between calls.
        Dim vm As New ucLCA
        vm.DocumentChanged(addedElemsCount, deletedElemsCount, modifiedElemsCount)

    End Sub

    Private Sub OnDocumentClosing(sender As Object, e As DocumentClosingEventArgs)
        Try
            Dim vm As New ucLCA
            ' Set before closeDropdowns runs, as in the visibility handler.
            unitOpened = True
            vm.closeDropdowns()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub OnViewActivated(sender As Object, e As ViewActivatedEventArgs)
        Try
            ' Keeps curModel following the document whose view was activated, so switching between
            ' open documents updates it. Failures are ignored.
            curModel = System.IO.Path.GetFileNameWithoutExtension(e.Document.PathName)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OnDockableFrameVisibilityChanged(sender As Object, e As DockableFrameVisibilityChangedEventArgs)
        Try
            ' Runs for every pane's visibility change, before the filter below.
            Dim vm As New ucLCA
            unitOpened = True
            vm.closeDropdowns()
        Catch ex As Exception

        End Try

        ' Guid.ToString yields lowercase, so a case-insensitive comparison is needed. For example,
        ' "72829cec-…" matches the uppercase constant.
        If Not String.Equals(e.PaneId.Guid.ToString, "72829CEC-8635-4B70-833D-C88D6481713D", StringComparison.OrdinalIgnoreCase) Then
            Return
        End If

        ' Saving on each change writes the setting at once, so it survives even if Revit exits
        ' abnormally.
        If e.DockableFrameShown = True Then
            PluginVisible = True
            My.Settings.pluginstartup = True
            My.Settings.Save()
        Else
            PluginVisible = False
            My.Settings.pluginstartup = False
            My.Settings.Save()
        End If

    End Sub

    Private Sub OnDockableFrameFocusChanged(sender As Object, e As DockableFrameFocusChangedEventArgs)

    End Sub

    Private Sub OnIdling(sender As Object, e As IdlingEventArgs)

    End Sub

End Class

''' <summary>
''' The command is enabled only when Revit has no active UI document; selectedCategories is not
''' consulted.
''' </summary>
Public Class AvailabilityNoOpenDocument
    Implements IExternalCommandAvailability

    Public Function IsCommandAvailable(applicationData As UIApplication,
          selectedCategories As CategorySet) _
      As Boolean Implements _
            IExternalCommandAvailability.IsCommandAvailable
        If Nothing Is applicationData.ActiveUIDocument Then
            Return True
        End If

        Return False
    End Function
End Class
