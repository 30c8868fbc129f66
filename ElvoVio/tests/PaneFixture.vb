' Test fixture: the LCA service replacement on a free loopback port, the host example's joining of
' the add-in on the sample model, and the pane in its form on a UI thread of its own.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports Autodesk.Revit.UI
Imports ElvoVio

<CollectionDefinition("pane")>
Public Class PaneCollection
    Implements ICollectionFixture(Of PaneFixture)
End Class

Public Class PaneFixture
    Implements IDisposable

    Public Const UserName As String = "tester", Password As String = "s3cret"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "elvovio-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly RepoRoot As String
    Public ReadOnly BaseUrl As String
    Public UIApp As UIApplication
    Public Pane As ucLCA
    Public Form As Form
    ''' <summary>Modal windows (message boxes and dialogs) the pane opened: type name, caption, text.</summary>
    Public ReadOnly Dialogs As New List(Of String)
    Private ReadOnly service As Process
    Private ReadOnly host As Process
    Private ReadOnly uiThread As Thread

    Public Sub New()
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        Dim dir = bin
        Do Until File.Exists(Path.Combine(dir, "LCA.sln"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        RepoRoot = dir
        Dim model = Path.Combine(RepoRoot, "stubs", "model", "sample.json")
        Directory.CreateDirectory(Path.Combine(Root, "appdata"))
        Environment.SetEnvironmentVariable("Appdata", Path.Combine(Root, "appdata"))
        ' Mono keeps user.config (My.Settings, the saved login) below XDG_DATA_HOME.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Root, "data"))

        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        service = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(bin, "LcaService.exe")}"" {port} {UserName} {Password}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        service.StandardOutput.ReadLine()
        BaseUrl = $"http://127.0.0.1:{port}/"
        Seltator.Properties.Settings.Default.ServiceUrl = BaseUrl
        ' The pane looks for the host's process by its name, Revit: the host example stands for it.
        host = Process.Start(New ProcessStartInfo(Path.Combine(bin, "Revit"), $"""{Path.Combine(bin, "Revit.exe")}"" ""{model}""") With {.UseShellExecute = False})
        Do Until Process.GetProcessesByName("Revit").Any()
            Thread.Sleep(100)
        Loop

        Dim ready As New ManualResetEvent(False)
        uiThread = New Thread(Sub()
                                  UIApp = RevitHost.Host.Open(model)
                                  RevitHost.Host.Run(UIApp, "ElvoVio.ShowDockableWindow")
                                  Pane = New ucLCA()
                                  Form = RevitHost.Host.Pane(Pane)
                                  Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
                                  AddHandler closer.Tick, AddressOf CloseModals
                                  closer.Start()
                                  AddHandler Form.Shown, Sub() ready.Set()
                                  Application.Run(Form)
                              End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        Assert.True(ready.WaitOne(120000), "the pane did not load")
        Settle()
    End Sub

    ''' <summary>Closes any modal window other than the pane's form, as a user would, and records it.</summary>
    Private Sub CloseModals(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f IsNot Form AndAlso f.Modal Then
                Dim text = f.Controls.Cast(Of Control).Select(Function(c) c.Text).Where(Function(t) t <> "" AndAlso t <> "OK")
                SyncLock Dialogs
                    Dialogs.Add(f.GetType().Name & ": " & f.Text & ": " & String.Join(" ", text))
                End SyncLock
                f.DialogResult = DialogResult.OK
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>Runs the action on the pane's UI thread, then lets the queued work finish.</summary>
    Public Sub UI(action As Action)
        Form.Invoke(action)
        Settle()
    End Sub

    Public Function UI(Of T)(func As Func(Of T)) As T
        Return CType(Form.Invoke(func), T)
    End Function

    ''' <summary>Lets the UI thread run what it has queued (events, async continuations).</summary>
    Public Sub Settle()
        For i = 1 To 5
            Form.Invoke(Sub() Application.DoEvents())
            Thread.Sleep(20)
        Next
    End Sub

    Public Function TakeDialogs() As List(Of String)
        SyncLock Dialogs
            Dim list = Dialogs.ToList()
            Dialogs.Clear()
            Return list
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In {service, host}
            If Not p.HasExited Then p.Kill()
            p.Dispose()
        Next
    End Sub
End Class
