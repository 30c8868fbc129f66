// Stand-in for the host program's API (Revit: documents, ids, parameters, transactions), not the real thing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.Revit.DB;

namespace Autodesk.Revit.Attributes
{
    public enum TransactionMode { Manual, ReadOnly }

    [AttributeUsage(AttributeTargets.Class)]
    public class TransactionAttribute : Attribute
    {
        public TransactionAttribute(TransactionMode mode) { }
    }
}

namespace Autodesk.Revit.ApplicationServices
{
    public class Application
    {
        internal readonly List<Document> documents = new List<Document>();
        internal readonly Dictionary<Guid, UI.DockablePane> panes = new Dictionary<Guid, UI.DockablePane>();

        /// <summary>Every open document: the models opened and the linked models they name.</summary>
        public DocumentSet Documents => new DocumentSet(documents);

        /// <summary>Reads a model file (plain JSON, see ModelFile) and the linked model files it names.</summary>
        public Document OpenDocumentFile(string filePath) => ModelFile.Open(this, filePath, false);

        public Creation.Application Create { get; } = new Creation.Application();
        public string SharedParametersFilename { get; set; }
        public DefinitionFile OpenSharedParameterFile() => throw StandIn.NotModelled("Shared parameter files");
    }

    public class ControlledApplication
    {
#pragma warning disable CS0067 // the stand-in records handlers; nothing raises these
        public event EventHandler<DB.Events.ApplicationInitializedEventArgs> ApplicationInitialized;
        public event EventHandler<DB.Events.DocumentOpenedEventArgs> DocumentOpened;
        public event EventHandler<DB.Events.DocumentChangedEventArgs> DocumentChanged;
        public event EventHandler<DB.Events.DocumentClosingEventArgs> DocumentClosing;
#pragma warning restore CS0067
    }
}

namespace Autodesk.Revit.Creation
{
    public class Application
    {
        public CategorySet NewCategorySet() => new CategorySet();
        /// <summary>
        /// Ignores the given categories and returns an empty binding, whereas Revit's binding
        /// applies to the categories it is created with.
        /// </summary>
        public InstanceBinding NewInstanceBinding(CategorySet categorySet) => new InstanceBinding();
    }
}

namespace Autodesk.Revit.DB
{
    internal static class StandIn
    {
        internal static NotSupportedException NotModelled(string what) =>
            new NotSupportedException(what + " are not modelled by the Revit API stand-in.");
    }

    public class Document
    {
        internal readonly List<Element> elements = new List<Element>();
        internal readonly Dictionary<int, Element> byId = new Dictionary<int, Element>();
        internal readonly List<Category> categories;
        internal readonly List<Phase> phases = new List<Phase>();
        internal List<ElementId> selection = new List<ElementId>();
        internal int openTransactions;

        internal Document(string pathName, string title, bool isLinked, List<Category> categories)
        {
            PathName = pathName;
            Title = title;
            IsLinked = isLinked;
            this.categories = categories;
            Settings = new Settings(new Categories(categories));
        }

        public string PathName { get; }
        public string Title { get; }
        public bool IsLinked { get; }
        public bool IsModifiable => openTransactions > 0;
        public Settings Settings { get; }
        public PhaseArray Phases => new PhaseArray(phases);
        public View ActiveView { get; internal set; }
        public BindingMap ParameterBindings { get; } = new BindingMap();

        /// <summary>As in the host program, a null id throws and an id of no element gives null.</summary>
        public Element GetElement(ElementId id) =>
            byId.TryGetValue((id ?? throw new ArgumentNullException(nameof(id))).IntegerValue, out var element) ? element : null;

        internal void Add(Element element)
        {
            elements.Add(element);
            byId.Add(element.Id.IntegerValue, element);
            if (element is Phase phase) phases.Add(phase);
        }
    }

    public class Settings
    {
        internal Settings(Categories categories) { Categories = categories; }
        public Categories Categories { get; }
    }

    public class Categories : IEnumerable
    {
        private readonly List<Category> list;
        internal Categories(List<Category> list) { this.list = list; }
        public Category this[BuiltInCategory category] => list.FirstOrDefault(c => c.Id.IntegerValue == (int)category);
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class Category
    {
        internal Category(int id, string name, bool hasMaterialQuantities)
        {
            Id = new ElementId(id);
            Name = name;
            HasMaterialQuantities = hasMaterialQuantities;
        }

        public ElementId Id { get; }
        public string Name { get; }
        public bool HasMaterialQuantities { get; }
    }

    public class PhaseArray : IEnumerable
    {
        private readonly List<Phase> list;
        internal PhaseArray(List<Phase> list) { this.list = list.ToList(); }
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class DocumentSet : IEnumerable
    {
        private readonly List<Document> list;
        internal DocumentSet(List<Document> list) { this.list = list.ToList(); }
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class CategorySet
    {
        /// <summary>
        /// Stores nothing and always returns true, whereas Revit's CategorySet keeps the inserted
        /// category.
        /// </summary>
        public bool Insert(Category category) => true;
    }

    public class ElementSet { }

    public class ElementId
    {
        public ElementId(int id) { IntegerValue = id; }
        public ElementId(BuiltInParameter parameterId) : this((int)parameterId) { }

        public int IntegerValue { get; }
        public static ElementId InvalidElementId { get; } = new ElementId(-1);

        public override bool Equals(object obj) => obj is ElementId other && other.IntegerValue == IntegerValue;
        public override int GetHashCode() => IntegerValue;
    }

    public enum StorageType { None, Integer, Double, String, ElementId }

    public class Parameter
    {
        private object value;
        private readonly string display;

        internal Parameter(string name, BuiltInParameter? builtIn, StorageType storageType, object value, string display)
        {
            Definition = new Definition(name);
            BuiltIn = builtIn;
            StorageType = storageType;
            this.value = value;
            this.display = display;
        }

        internal BuiltInParameter? BuiltIn { get; }
        public Definition Definition { get; }
        public StorageType StorageType { get; }
        public bool HasValue => value != null;

        public double AsDouble() => StorageType == StorageType.Double && value != null ? (double)value : 0;
        public int AsInteger() => StorageType == StorageType.Integer && value != null ? (int)value : 0;
        public string AsString() => StorageType == StorageType.String ? (string)value : null;
        public ElementId AsElementId() =>
            StorageType == StorageType.ElementId && value != null ? new ElementId((int)value) : ElementId.InvalidElementId;
        /// <summary>The "display" text of the model file, else the value as invariant text.</summary>
        public string AsValueString() => display ?? Convert.ToString(value, CultureInfo.InvariantCulture);

        /// <summary>
        /// Changes the value with no open transaction, whereas Revit throws when the document is
        /// not modifiable.
        /// </summary>
        public bool Set(int value)
        {
            if (StorageType != StorageType.Integer) return false;
            this.value = value;
            return true;
        }
    }

    public class ParameterSet : IEnumerable
    {
        private readonly List<Parameter> list;
        internal ParameterSet(List<Parameter> list) { this.list = list.ToList(); }
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class Definition
    {
        internal Definition(string name) { Name = name; }
        public string Name { get; }
        /// <summary>
        /// Always Invalid, whatever the definition, whereas Revit reports the definition's actual
        /// parameter type.
        /// </summary>
        public ParameterType ParameterType => ParameterType.Invalid;
    }

    public class ExternalDefinition : Definition
    {
        internal ExternalDefinition(string name) : base(name) { }
    }

    // Shared parameter files are not modelled: OpenSharedParameterFile throws, so these only compile.
    public class DefinitionFile
    {
        public DefinitionGroups Groups { get; }
    }

    public class DefinitionGroups : IEnumerable
    {
        public IEnumerator GetEnumerator() => Enumerable.Empty<DefinitionGroup>().GetEnumerator();
    }

    public class DefinitionGroup
    {
        public string Name { get; }
        public Definitions Definitions { get; }
    }

    public class Definitions
    {
        public Definition this[string name] => null;
    }

    public class InstanceBinding { }

    public class BindingMap
    {
        public bool Insert(Definition key, InstanceBinding item, BuiltInParameterGroup parameterGroup) =>
            throw StandIn.NotModelled("Parameter bindings");
        public bool Remove(Definition key) => throw StandIn.NotModelled("Parameter bindings");
    }

    public enum TransactionStatus { Uninitialized, Started, Committed, RolledBack }

    public class Transaction : IDisposable
    {
        private readonly Document document;
        private TransactionStatus status = TransactionStatus.Uninitialized;

        public Transaction(Document document) { this.document = document; }
        /// <summary>
        /// The name is dropped here, whereas Revit keeps it as the transaction's name.
        /// </summary>
        public Transaction(Document document, string name) : this(document) { }

        public TransactionStatus Start()
        {
            // As in the host program, a transaction cannot start while another is open.
            if (document.openTransactions > 0)
                throw new InvalidOperationException("Starting a new transaction is not permitted while another transaction is open.");
            document.openTransactions++;
            return status = TransactionStatus.Started;
        }

        public TransactionStatus Start(string name) => Start();

        /// <summary>
        /// Marks the transaction committed even if it was never started, whereas Revit throws for a
        /// transaction that is not in the Started state.
        /// </summary>
        public TransactionStatus Commit()
        {
            if (status == TransactionStatus.Started) document.openTransactions--;
            return status = TransactionStatus.Committed;
        }

        public TransactionStatus GetStatus() => status;

        /// <summary>
        /// Only closes the transaction: values set while it was open stay set, whereas disposing a
        /// started transaction in Revit rolls back its changes.
        /// </summary>
        public void Dispose()
        {
            if (status != TransactionStatus.Started) return;
            document.openTransactions--;
            status = TransactionStatus.RolledBack;
        }
    }

    public enum ParameterType { Invalid, Length, YesNo }

    public enum BuiltInParameterGroup { PG_AREA_SCHEDULE_CALCULATIONS }

    public enum BuiltInParameter
    {
        WALL_FUNCTION_PARAM,
        CURVE_ELEM_LENGTH,
        ALL_MODEL_TYPE_MARK,
        REBAR_ELEM_MATERIAL_PARAM,
        MATERIAL_ID_PARAM,
        STRUCTURAL_MATERIAL_PARAM,
        ALL_MODEL_DESCRIPTION,
        ALL_MODEL_MODEL,
        ALL_MODEL_MANUFACTURER,
        ALL_MODEL_COST,
        ALL_MODEL_TYPE_COMMENTS,
        ALL_MODEL_URL,
        ELEM_TYPE_PARAM,
        ALL_MODEL_FAMILY_NAME,
    }

    /// <summary>Values are those of the host program: category ids in a model equal them.</summary>
    public enum BuiltInCategory
    {
        OST_Walls = -2000011,
        OST_Floors = -2000032,
        OST_Roofs = -2000035,
        OST_Ceilings = -2000038,
        OST_StairsRailing = -2000126,
        OST_CurtainWallMullions = -2000171,
        OST_CableTray = -2008130,
        OST_CableTrayFitting = -2008126,
        OST_Conduit = -2008132,
        OST_ConduitFitting = -2008128,
        OST_DuctCurves = -2008000,
        OST_DuctFitting = -2008010,
        OST_DuctTerminal = -2008013,
        OST_ElectricalEquipment = -2001040,
        OST_ElectricalFixtures = -2001060,
        OST_LightingDevices = -2008087,
        OST_LightingFixtures = -2001120,
        OST_MechanicalEquipment = -2001140,
        OST_PipeCurves = -2008044,
        OST_PipeFitting = -2008049,
        OST_PlumbingFixtures = -2001160,
        OST_SpecialityEquipment = -2001350,
        OST_Sprinklers = -2008099,
    }
}

namespace Autodesk.Revit.DB.Events
{
    // Nothing in the stand-in raises the events these belong to.
    public class ApplicationInitializedEventArgs : EventArgs { }

    public class DocumentOpenedEventArgs : EventArgs
    {
        public Document Document { get; }
    }

    public class DocumentChangedEventArgs : EventArgs
    {
        public ICollection<ElementId> GetAddedElementIds() => new List<ElementId>();
        public ICollection<ElementId> GetDeletedElementIds() => new List<ElementId>();
        public ICollection<ElementId> GetModifiedElementIds() => new List<ElementId>();
    }

    public class DocumentClosingEventArgs : EventArgs { }
}
