// Stand-in for the host program's API (Revit: elements, types, views), not the real thing.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;

namespace Autodesk.Revit.DB
{
    /// <summary>Base of everything in a model. Subclasses carry the host program's class names,
    /// since the add-in keys rows on GetType().Name.</summary>
    public class Element
    {
        internal readonly List<Parameter> parameters = new List<Parameter>();
        internal readonly List<(ElementId Material, double Area, double Volume)> quantities =
            new List<(ElementId, double, double)>();
        internal ElementId typeId = ElementId.InvalidElementId;
        internal ElementId createdPhaseId;
        internal ElementId demolishedPhaseId;

        public ElementId Id { get; internal set; }
        public string Name { get; set; }
        public Category Category { get; internal set; }
        public Document Document { get; internal set; }

        public ElementId GetTypeId() => typeId;

        /// <summary>
        /// Ignores returnPaintMaterials and lists a material once for each of its quantity entries,
        /// whereas Revit returns each material id once and includes paint materials only when
        /// asked.
        /// </summary>
        public ICollection<ElementId> GetMaterialIds(bool returnPaintMaterials) =>
            quantities.Select(q => q.Material).ToList();

        /// <summary>Square feet.</summary>
        public double GetMaterialArea(ElementId materialId, bool usePaintMaterial) =>
            quantities.Where(q => q.Material.Equals(materialId)).Sum(q => q.Area);

        /// <summary>Cubic feet.</summary>
        public double GetMaterialVolume(ElementId materialId) =>
            quantities.Where(q => q.Material.Equals(materialId)).Sum(q => q.Volume);

        public Parameter LookupParameter(string name) => parameters.FirstOrDefault(p => p.Definition.Name == name);
        public Parameter Parameter(BuiltInParameter parameterId) => parameters.FirstOrDefault(p => p.BuiltIn == parameterId);
        public ParameterSet Parameters => new ParameterSet(parameters);
        public IList<Parameter> GetOrderedParameters() => parameters.ToList();
    }

    public class ElementType : Element
    {
        internal string familyName;
        public virtual string FamilyName => familyName;
    }

    public class FamilySymbol : ElementType
    {
        internal ElementId familyId = ElementId.InvalidElementId;
        public Family Family => Document.GetElement(familyId) as Family;
        public override string FamilyName => Family?.Name;
    }

    public class Family : Element
    {
        public Structure.StructuralMaterialType StructuralMaterialType { get; internal set; }
    }

    public class FamilyInstance : Element
    {
        public FamilySymbol Symbol => Document.GetElement(typeId) as FamilySymbol;
    }

    public class Panel : FamilyInstance { }

    public class Mullion : FamilyInstance { }

    /// <summary>Type with layers: base of wall, floor, ceiling and roof types.</summary>
    public class HostObjAttributes : ElementType
    {
        internal List<CompoundStructureLayer> layers;
        public CompoundStructure GetCompoundStructure() => layers == null ? null : new CompoundStructure(layers);
    }

    public enum WallKind { Basic, Curtain }

    public class WallType : HostObjAttributes
    {
        public WallKind Kind { get; internal set; }
    }

    public class FloorType : HostObjAttributes { }

    public class CeilingType : HostObjAttributes { }

    public class RoofType : HostObjAttributes { }

    public class CompoundStructure
    {
        private readonly List<CompoundStructureLayer> layers;
        internal CompoundStructure(List<CompoundStructureLayer> layers) { this.layers = layers; }
        public IList<CompoundStructureLayer> GetLayers() => layers.ToList();
    }

    public class CompoundStructureLayer
    {
        internal CompoundStructureLayer(double width, ElementId materialId)
        {
            Width = width;
            MaterialId = materialId;
        }

        /// <summary>Feet.</summary>
        public double Width { get; }
        public ElementId MaterialId { get; }
    }

    public class Wall : Element
    {
        public WallType WallType => Document.GetElement(typeId) as WallType;
        /// <summary>Nothing unless the model gives the wall panels or mullions.</summary>
        public CurtainGrid CurtainGrid { get; internal set; }
    }

    public class CurtainGrid
    {
        internal List<ElementId> panelIds = new List<ElementId>();
        internal List<ElementId> mullionIds = new List<ElementId>();
        public ICollection<ElementId> GetPanelIds() => panelIds.ToList();
        public ICollection<ElementId> GetMullionIds() => mullionIds.ToList();
    }

    public class Floor : Element { }

    public class Ceiling : Element { }

    public class FootPrintRoof : Element { }

    public class WallFoundation : Element { }

    public class Part : Element
    {
        internal ElementId sourceId = ElementId.InvalidElementId;
        /// <summary>
        /// Always gives exactly one entry, which holds InvalidElementId when the model names no
        /// source, whereas Revit returns the part's actual source elements.
        /// </summary>
        public ICollection<LinkElementId> GetSourceElementIds() => new List<LinkElementId> { new LinkElementId(sourceId) };
    }

    public class LinkElementId
    {
        internal LinkElementId(ElementId hostElementId) { HostElementId = hostElementId; }
        public ElementId HostElementId { get; }
    }

    public class Material : Element
    {
        public string MaterialClass { get; internal set; }
    }

    public class Phase : Element { }

    public class FillPatternElement : Element
    {
        internal bool isSolidFill;
        public FillPattern GetFillPattern() => new FillPattern(isSolidFill);
    }

    public class FillPattern
    {
        internal FillPattern(bool isSolidFill) { IsSolidFill = isSolidFill; }
        public bool IsSolidFill { get; }
    }

    public enum TemporaryViewMode { TemporaryHideIsolate }

    /// <summary>Keeps per-element graphic overrides and the temporary isolation, readable through
    /// the host program's own getters.</summary>
    public class View : Element
    {
        private readonly Dictionary<int, OverrideGraphicSettings> overrides = new Dictionary<int, OverrideGraphicSettings>();
        private HashSet<int> isolated;

        /// <summary>
        /// Always true here, whatever the view, whereas Revit answers for the particular view.
        /// </summary>
        public bool CanEnableTemporaryViewPropertiesMode() => true;

        public void IsolateElementsTemporary(ICollection<ElementId> elementIds) =>
            isolated = new HashSet<int>(elementIds.Select(id => id.IntegerValue));

        public void DisableTemporaryViewMode(TemporaryViewMode mode) => isolated = null;

        public bool IsInTemporaryViewMode(TemporaryViewMode mode) => isolated != null;

        public bool IsElementVisibleInTemporaryViewMode(TemporaryViewMode mode, ElementId elementId) =>
            isolated == null || isolated.Contains(elementId.IntegerValue);

        /// <summary>
        /// Takes effect with no open transaction, whereas Revit throws when the document is not
        /// modifiable.
        /// </summary>
        public void SetElementOverrides(ElementId elementId, OverrideGraphicSettings overrideGraphicSettings) =>
            overrides[elementId.IntegerValue] = overrideGraphicSettings;

        public OverrideGraphicSettings GetElementOverrides(ElementId elementId) =>
            overrides.TryGetValue(elementId.IntegerValue, out var settings) ? settings : new OverrideGraphicSettings();
    }

    public class View3D : View
    {
        public static View3D CreateIsometric(Document document, ElementId viewFamilyTypeId) =>
            throw StandIn.NotModelled("New views");
        /// <summary>
        /// Ignores the orientation, so the view is unchanged, whereas Revit reorients the view.
        /// </summary>
        public void SetOrientation(ViewOrientation3D newViewOrientation3D) { }
    }

    public enum ViewFamily { ThreeDimensional }

    public class ViewFamilyType : ElementType
    {
        public ViewFamily ViewFamily { get; internal set; }
    }

    public class ViewOrientation3D
    {
        public ViewOrientation3D(XYZ eyePosition, XYZ upDirection, XYZ forwardDirection) { }
    }

    public class XYZ
    {
        /// <summary>
        /// Keeps none of the coordinates and has no X, Y or Z, unlike Revit's XYZ.
        /// </summary>
        public XYZ(double x, double y, double z) { }
    }

    public class OverrideGraphicSettings
    {
        /// <summary>Nothing when not overridden.</summary>
        public Color ProjectionFillColor { get; private set; }
        public bool IsProjectionFillPatternVisible { get; private set; } = true;
        public ElementId ProjectionFillPatternId { get; private set; } = ElementId.InvalidElementId;

        public OverrideGraphicSettings SetProjectionFillColor(Color color)
        {
            ProjectionFillColor = color;
            return this;
        }

        public OverrideGraphicSettings SetProjectionFillPatternVisible(bool fillPatternVisible)
        {
            IsProjectionFillPatternVisible = fillPatternVisible;
            return this;
        }

        public OverrideGraphicSettings SetProjectionFillPatternId(ElementId fillPatternId)
        {
            ProjectionFillPatternId = fillPatternId;
            return this;
        }
    }

    public class Color
    {
        public Color(byte red, byte green, byte blue)
        {
            Red = red;
            Green = green;
            Blue = blue;
        }

        public byte Red { get; }
        public byte Green { get; }
        public byte Blue { get; }
    }
}

namespace Autodesk.Revit.DB.Structure
{
    public enum StructuralMaterialType { Undefined, Steel, Concrete, Wood, Other, PrecastConcrete, Generic, Aluminum }

    public class Rebar : Element
    {
        internal ElementId hostId = ElementId.InvalidElementId;
        /// <summary>Feet.</summary>
        public double TotalLength { get; internal set; }
    }

    public class RebarBarType : ElementType
    {
        /// <summary>Feet.</summary>
        public double BarDiameter { get; internal set; }
    }

    public class RebarHostData
    {
        private readonly Element host;
        private RebarHostData(Element host) { this.host = host; }

        /// <summary>Nothing for an element that hosts no bars.</summary>
        public static RebarHostData GetRebarHostData(Element host)
        {
            // Gives null for an element that hosts no bars, whereas Revit gives host data for any
            // element able to host bars, even one with none in it.
            var data = new RebarHostData(host);
            return data.GetRebarsInHost().Count > 0 ? data : null;
        }

        public IList<Rebar> GetRebarsInHost() =>
            host.Document.elements.OfType<Rebar>().Where(r => r.hostId.Equals(host.Id)).ToList();
    }
}

namespace Autodesk.Revit.DB.Architecture
{
    public class Railing : Element { }
}

namespace Autodesk.Revit.DB.Electrical
{
    public class CableTray : Element { }

    public class Conduit : Element { }
}

namespace Autodesk.Revit.DB.Mechanical
{
    public class Duct : Element { }
}

namespace Autodesk.Revit.DB.Plumbing
{
    public class Pipe : Element { }
}
