// Stand-in for the host program's API (Revit UI, its ribbon and Revit.Async), not the real thing.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Events;

namespace Autodesk.Revit.UI
{
    public enum Result { Succeeded }

    public interface IExternalCommand
    {
        Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements);
    }

    public interface IExternalApplication
    {
        Result OnStartup(UIControlledApplication application);
        Result OnShutdown(UIControlledApplication application);
    }

    public interface IExternalCommandAvailability
    {
        bool IsCommandAvailable(UIApplication applicationData, CategorySet selectedCategories);
    }

    public interface IExternalEventHandler
    {
        void Execute(UIApplication app);
        string GetName();
    }

    public interface IDockablePaneProvider
    {
        void SetupDockablePane(DockablePaneProviderData data);
    }

    public class ExternalCommandData
    {
        public UIApplication Application { get; set; }
    }

    public class UIApplication
    {
        /// <summary>Stand-in only: the UIApplication that ExternalEvent and RevitTask hand to the
        /// add-in. The host sets it.</summary>
        public static UIApplication Current { get; set; }

        public UIApplication(Application application) { Application = application; }

        public Application Application { get; }
        public UIDocument ActiveUIDocument { get; private set; }

        public UIDocument OpenAndActivateDocument(string fileName) =>
            ActiveUIDocument = new UIDocument(Application.OpenDocumentFile(fileName));

        public void RegisterDockablePane(DockablePaneId id, string title, IDockablePaneProvider provider) =>
            DockablePane.Register(Application, id, title);

        public DockablePane GetDockablePane(DockablePaneId id) => DockablePane.Get(Application, id);
    }

    /// <summary>Records the ribbon tabs, panels, buttons and panes it is given.</summary>
    public class UIControlledApplication
    {
        private readonly Application application;
        private readonly Dictionary<string, List<RibbonPanel>> tabs = new Dictionary<string, List<RibbonPanel>>();

        public UIControlledApplication(Application application) { this.application = application; }

        public ControlledApplication ControlledApplication { get; } = new ControlledApplication();

        public void CreateRibbonTab(string tabName) => tabs.Add(tabName, new List<RibbonPanel>());

        public RibbonPanel CreateRibbonPanel(string tabName, string panelName)
        {
            var panel = new RibbonPanel(panelName);
            tabs[tabName].Add(panel);
            return panel;
        }

        public List<RibbonPanel> GetRibbonPanels(string tabName) => tabs[tabName].ToList();

        public void RegisterDockablePane(DockablePaneId id, string title, IDockablePaneProvider provider) =>
            DockablePane.Register(application, id, title);

        public DockablePane GetDockablePane(DockablePaneId id) => DockablePane.Get(application, id);

#pragma warning disable CS0067 // the stand-in records handlers; nothing raises these
        public event EventHandler<ViewActivatedEventArgs> ViewActivated;
        public event EventHandler<DockableFrameFocusChangedEventArgs> DockableFrameFocusChanged;
        public event EventHandler<DockableFrameVisibilityChangedEventArgs> DockableFrameVisibilityChanged;
        public event EventHandler<ApplicationClosingEventArgs> ApplicationClosing;
        public event EventHandler<IdlingEventArgs> Idling;
#pragma warning restore CS0067
    }

    public class UIDocument
    {
        public UIDocument(Document document)
        {
            Document = document;
            Selection = new global::Autodesk.Revit.UI.Selection.Selection(document);
        }

        public Document Document { get; }
        public Selection.Selection Selection { get; }
        public View ActiveView => Document.ActiveView;
        public void RefreshActiveView() { }
    }

    public class RibbonPanel
    {
        private readonly List<PushButtonData> items = new List<PushButtonData>();
        internal RibbonPanel(string name) { Name = name; }
        public string Name { get; }
        public void AddItem(PushButtonData itemData) => items.Add(itemData);
        public IList<PushButtonData> GetItems() => items.ToList();
    }

    public class PushButtonData
    {
        private ContextualHelp contextualHelp;

        public PushButtonData(string name, string text, string assemblyName, string className)
        {
            Name = name;
            Text = text;
            AssemblyName = assemblyName;
            ClassName = className;
        }

        public string Name { get; }
        public string Text { get; }
        public string AssemblyName { get; }
        public string ClassName { get; }
        // WPF-typed properties keep an object field, so that the class loads under Mono, which has no WPF.
        private object largeImage;
        public System.Windows.Media.ImageSource LargeImage
        {
            get => (System.Windows.Media.ImageSource)largeImage;
            set => largeImage = value;
        }

        public string ToolTip { get; set; }
        public void SetContextualHelp(ContextualHelp contextualHelp) => this.contextualHelp = contextualHelp;
        public ContextualHelp GetContextualHelp() => contextualHelp;
    }

    public enum ContextualHelpType { Url }

    public class ContextualHelp
    {
        public ContextualHelp(ContextualHelpType helpType, string helpPath)
        {
            HelpType = helpType;
            HelpPath = helpPath;
        }

        public ContextualHelpType HelpType { get; }
        public string HelpPath { get; }
    }

    public class DockablePaneId
    {
        public DockablePaneId(Guid guid) { Guid = guid; }
        public Guid Guid { get; }
    }

    /// <summary>Registered per Application, so panes registered at start-up are found by commands.</summary>
    public class DockablePane
    {
        private readonly string title;
        private bool shown;

        private DockablePane(DockablePaneId id, string title)
        {
            Id = id;
            this.title = title;
        }

        internal static void Register(Application application, DockablePaneId id, string title) =>
            application.panes[id.Guid] = new DockablePane(id, title);

        internal static DockablePane Get(Application application, DockablePaneId id) =>
            application.panes.TryGetValue(id.Guid, out var pane)
                ? pane
                : throw new InvalidOperationException("No dockable pane is registered with id " + id.Guid + ".");

        public DockablePaneId Id { get; }
        public string GetTitle() => title;
        public void Show() => shown = true;
        public void Hide() => shown = false;
        public bool IsShown() => shown;
    }

    public class DockablePaneProviderData
    {
        private object frameworkElement; // see PushButtonData.LargeImage
        public System.Windows.FrameworkElement FrameworkElement
        {
            get => (System.Windows.FrameworkElement)frameworkElement;
            set => frameworkElement = value;
        }

        public DockablePaneState InitialState { get; set; }
        public EditorInteraction EditorInteraction { get; set; }
    }

    public enum DockPosition { Right = 59421, Bottom = 59422 }

    public class DockablePaneState
    {
        public DockPosition DockPosition { get; set; }
    }

    public enum EditorInteractionType { KeepAlive = 1 }

    public class EditorInteraction
    {
        public EditorInteraction(EditorInteractionType type) { }
    }

    /// <summary>Raise runs the handler at once, on the calling thread, with UIApplication.Current.
    /// As in the host program, an exception in the handler does not reach the caller of Raise; it
    /// is written to standard error.</summary>
    public class ExternalEvent
    {
        private readonly IExternalEventHandler handler;
        private ExternalEvent(IExternalEventHandler handler) { this.handler = handler; }

        public static ExternalEvent Create(IExternalEventHandler handler) => new ExternalEvent(handler);

        public void Raise()
        {
            try
            {
                handler.Execute(UIApplication.Current);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("ExternalEvent " + handler.GetName() + ": " + e);
            }
        }
    }

    public static class TaskDialog
    {
        /// <summary>Writes the title and the message to standard output.</summary>
        public static void Show(string title, string mainInstruction) =>
            Console.WriteLine("TaskDialog [" + title + "] " + mainInstruction);
    }
}

namespace Autodesk.Revit.UI.Selection
{
    public class Selection
    {
        private readonly Document document;
        internal Selection(Document document) { this.document = document; }

        public ICollection<ElementId> GetElementIds() => document.selection.ToList();

        /// <summary>Invalid ids are dropped, so a list holding only InvalidElementId clears the selection.
        /// As in Revit, a change of selection retitles the Modify tab.</summary>
        public void SetElementIds(ICollection<ElementId> elementIds)
        {
            document.selection = elementIds.Where(id => !id.Equals(ElementId.InvalidElementId)).ToList();
            Autodesk.Windows.ComponentManager.Ribbon.Tabs.First(t => t.Id == "Modify").Title = "Modify";
        }
    }
}

namespace Autodesk.Revit.UI.Events
{
    // Nothing in the stand-in raises the events these belong to.
    public class ViewActivatedEventArgs : EventArgs
    {
        public Document Document { get; }
    }

    public class DockableFrameVisibilityChangedEventArgs : EventArgs
    {
        public DockablePaneId PaneId { get; }
        public bool DockableFrameShown { get; }
    }

    public class DockableFrameFocusChangedEventArgs : EventArgs { }

    public class ApplicationClosingEventArgs : EventArgs { }

    public class IdlingEventArgs : EventArgs { }
}

namespace Autodesk.Windows
{
    public static class ComponentManager
    {
        /// <summary>Tabs "Architecture" and "Modify"; setting a tab's Title raises its PropertyChanged.</summary>
        public static RibbonControl Ribbon { get; } = new RibbonControl();
    }

    public class RibbonControl
    {
        public List<RibbonTab> Tabs { get; } = new List<RibbonTab>
        {
            new RibbonTab { Id = "Architecture", Title = "Architecture" },
            new RibbonTab { Id = "Modify", Title = "Modify" },
        };
    }

    public class RibbonTab : INotifyPropertyChanged
    {
        private string title;

        public string Id { get; set; }

        public string Title
        {
            get => title;
            set
            {
                title = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Title)));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}

namespace Revit.Async
{
    using Autodesk.Revit.UI;

    /// <summary>Runs the delegate at once with UIApplication.Current and returns a completed task
    /// (faulted if the delegate threw).</summary>
    public static class RevitTask
    {
        public static void Initialize() { }

        public static Task RunAsync(Action<UIApplication> action)
        {
            try
            {
                action(UIApplication.Current);
                return Task.CompletedTask;
            }
            catch (Exception e)
            {
                return Task.FromException(e);
            }
        }

        public static Task<T> RunAsync<T>(Func<UIApplication, T> function)
        {
            try
            {
                return Task.FromResult(function(UIApplication.Current));
            }
            catch (Exception e)
            {
                return Task.FromException<T>(e);
            }
        }
    }
}
