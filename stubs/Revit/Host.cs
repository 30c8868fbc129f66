// Stand-in for the host program (Revit), not the real thing: a short example that opens a model,
// joins the add-in as Revit and its dockable page would, shows the pane and runs a command.
using System;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using ElvoVio;

namespace RevitHost
{
    public static class Host
    {
        /// <summary>Opens the model as the active document, initialises RevitTask, creates the
        /// external event as MainPage.New does and registers the pane as OnApplicationInitialized does.</summary>
        public static UIApplication Open(string modelPath)
        {
            var uiapp = new UIApplication(new Autodesk.Revit.ApplicationServices.Application());
            uiapp.OpenAndActivateDocument(modelPath);
            UIApplication.Current = uiapp;
            Revit.Async.RevitTask.Initialize();
            ModPublic.handler = new extHandler();
            ModPublic.ExEvent = ExternalEvent.Create(ModPublic.handler);
            ModPublic.dpid = new DockablePaneId(new Guid("72829CEC-8635-4B70-833D-C88D6481713D"));
            uiapp.RegisterDockablePane(ModPublic.dpid, "LCA", null);
            return uiapp;
        }

        /// <summary>Runs an add-in command by its class name, as its ribbon button would.</summary>
        public static Result Run(UIApplication uiapp, string className)
        {
            var command = (IExternalCommand)Activator.CreateInstance(typeof(ucLCA).Assembly.GetType(className, true));
            string message = null;
            return command.Execute(new ExternalCommandData { Application = uiapp }, ref message, new ElementSet());
        }

        /// <summary>Where Revit shows MainPage (WPF, which Mono lacks), a form holds ucLCA.</summary>
        public static Form Pane(ucLCA pane)
        {
            var form = new Form { Text = "LCA", Width = 900, Height = 700 };
            pane.Dock = DockStyle.Fill;
            form.Controls.Add(pane);
            return form;
        }

        /// <summary>Revit calls OnShutdown of the add-in's application when it closes.</summary>
        public static Result Shutdown(UIApplication uiapp)
        {
            var ribbon = (IExternalApplication)Activator.CreateInstance(typeof(ucLCA).Assembly.GetType("ElvoVio.Ribbon", true), true);
            return ribbon.OnShutdown(new UIControlledApplication(uiapp.Application));
        }

        /// <summary>Revit &lt;model.json&gt; [command class]: shows the pane as "LCA in Revit" does, then
        /// runs the named command as its ribbon button would; the host closes when the pane is hidden.</summary>
        [STAThread]
        public static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            var uiapp = Open(args[0]);
            Run(uiapp, "ElvoVio.ShowDockableWindow");
            var form = Pane(new ucLCA());
            // The model file's "selection" stands for the user's pick, made once the pane is up.
            var selection = uiapp.ActiveUIDocument.Selection;
            form.Shown += (sender, e) => selection.SetElementIds(selection.GetElementIds());
            if (args.Length > 1)
            {
                form.Shown += (sender, e) =>
                {
                    Run(uiapp, args[1]);
                    if (!uiapp.GetDockablePane(ModPublic.dpid).IsShown())
                    {
                        form.Close();
                    }
                };
            }
            Application.Run(form);
            Shutdown(uiapp);
        }
    }
}
