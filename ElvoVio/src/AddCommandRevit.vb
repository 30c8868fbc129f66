' Revit external commands for one dockable pane and two web pages. RegisterDockableWindow builds a
' MainPage and registers it with Revit under a fixed pane id. ShowDockableWindow and
' HideDockableWindows later fetch that pane by id and show or hide it, keeping the shared
' PluginVisible flag in step. ShowCloud hands its work to a new ucLCA, and ShowHelp and
' ShowDeveloper only start a URL.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Manual transaction mode lets this command open its own transactions; the other commands are
''' ReadOnly and may not change the document.
''' </summary>
<TransactionAttribute(TransactionMode.Manual)>
Public Class RegisterDockableWindow
    Implements IExternalCommand
    ''' <summary>
    ''' Holds the page that is registered as the pane's content; each run of Execute replaces it
    ''' with a new MainPage.
    ''' </summary>
    Dim m_MyDockableWindow As MainPage = Nothing
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim aProviderData As DockablePaneProviderData = New DockablePaneProviderData()

        m_MyDockableWindow = New MainPage()

        aProviderData.FrameworkElement = m_MyDockableWindow
        aProviderData.EditorInteraction = New EditorInteraction(EditorInteractionType.KeepAlive)
        aProviderData.InitialState = New DockablePaneState()

        aProviderData.InitialState.DockPosition = DockPosition.Right

        Dim id As DockablePaneId
        ' HideDockableWindows rebuilds this same GUID, so both commands address this one pane.
        id = New DockablePaneId(New Guid("72829CEC-8635-4B70-833D-C88D6481713D"))

        ' The pane is registered under the title LCA, with the page passed as its provider.
        commandData.Application.RegisterDockablePane(id, "LCA", m_MyDockableWindow)

        Return Result.Succeeded
    End Function

End Class

<TransactionAttribute(TransactionMode.ReadOnly)>
Public Class ShowDockableWindow
    Implements IExternalCommand
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Try
            PluginVisible = True
            Dim dockablePane As DockablePane = commandData.Application.GetDockablePane(dpid)

            dockablePane.Show()

        Catch ex As Exception
            ' Any failure in the lookup or in Show ends here; the user gets an information box and
            ' the command still reports success to Revit.
            MessageBox.Show("In order to launch the plugin, please open a Revit model while Revit application is already open. The plugin will be then available to be used with all open models", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return Result.Succeeded
    End Function
End Class

<TransactionAttribute(TransactionMode.ReadOnly)>
Public Class HideDockableWindows
    Implements IExternalCommand

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim id As DockablePaneId
        id = New DockablePaneId(New Guid("72829CEC-8635-4B70-833D-C88D6481713D"))
        ' There is no Try here, so if the pane cannot be fetched the exception goes to Revit and
        ' PluginVisible is not cleared.
        commandData.Application.GetDockablePane(id).Hide()
        PluginVisible = False
        Return Result.Succeeded
    End Function
End Class

<TransactionAttribute(TransactionMode.ReadOnly)>
Public Class ShowCloud
    Implements IExternalCommand
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Try


            Dim dockablePane As DockablePane = commandData.Application.GetDockablePane(dpid)

            Dim lca As ucLCA = New ucLCA
            ' Each run builds a new ucLCA and calls LCAinCloud(True) on it; any error ends in the
            ' same information box as ShowDockableWindow.
            lca.LCAinCloud(True)

        Catch ex As Exception
            MessageBox.Show("In order to launch the plugin, please open a Revit model while Revit application is already open. The plugin will be then available to be used with all open models", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            '  Active document needed
        End Try
        Return Result.Succeeded
    End Function
End Class

<TransactionAttribute(TransactionMode.ReadOnly)>
Public Class ShowHelp
    Implements IExternalCommand
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' Process.Start with a URL hands it to the system's default handler and returns at once,
        ' so the command reports success without waiting.
        System.Diagnostics.Process.Start("https://www.lca-support.example/support/integrations/")
        Return Result.Succeeded
    End Function
End Class

<TransactionAttribute(TransactionMode.ReadOnly)>
Public Class ShowDeveloper
    Implements IExternalCommand
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        System.Diagnostics.Process.Start("http://www.plugin-developer.example")
        Return Result.Succeeded
    End Function
End Class
