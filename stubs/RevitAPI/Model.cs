// Stand-in for the host program's API (Revit: reading a model), not the real thing.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Electrical;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.DB.Structure;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Autodesk.Revit.DB
{
    /// <summary>
    /// Reads a model file: plain JSON, quantities in feet, square feet and cubic feet.
    /// <code>
    /// { "title": "…",                      (default: file name without extension)
    ///   "categories": [ { "id": -2000011, "name": "Walls", "hasMaterialQuantities": true } ],
    ///   "materials": [ … ], "phases": [ … ], "fillPatterns": [ … ], "views": [ … ],
    ///   "families": [ … ], "types": [ … ], "elements": [ … ],   (all element entries, see below)
    ///   "activeView": 31, "selection": [ 301 ],
    ///   "links": [ "annex.json" ] }         (linked model files, relative to this file)
    /// </code>
    /// An element entry has "id", "class" (defaults: Material, Phase, FillPatternElement, View,
    /// Family; required in types and elements), "name" (default: its type's name), "category"
    /// (category id), "type" (type id), "phaseCreated", "phaseDemolished" (phase ids),
    /// "parameters": [ { "name", "builtIn" (BuiltInParameter name), "storage" (StorageType name;
    /// default String for a text value, else Double), "value", "display" (AsValueString) } ],
    /// "materialQuantities": [ { "material", "area", "volume" } ], and by class:
    /// Material "materialClass"; FillPatternElement "solid"; Family "structuralMaterialType";
    /// types "familyName"; FamilySymbol "family"; WallType "kind" (Basic or Curtain);
    /// wall, floor, ceiling and roof types "layers": [ { "material", "width" } ];
    /// RebarBarType "barDiameter"; Wall "panels", "mullions" (ids); Part "source";
    /// Rebar "host", "totalLength". Elements are kept in file order.
    /// </summary>
    internal static class ModelFile
    {
        internal static Document Open(Application application, string path, bool isLinked)
        {
            string fullPath = Path.GetFullPath(path);
            var model = JsonConvert.DeserializeObject<ModelJson>(File.ReadAllText(fullPath));
            var categories = (model.Categories ?? new List<CategoryJson>())
                .Select(c => new Category(c.Id, c.Name, c.HasMaterialQuantities)).ToList();
            var document = new Document(fullPath, model.Title ?? Path.GetFileNameWithoutExtension(fullPath), isLinked, categories);
            application.documents.Add(document);

            void AddAll(List<ElementJson> entries, string defaultClass)
            {
                foreach (var entry in entries ?? new List<ElementJson>())
                    document.Add(Create(document, entry, entry.Class ?? defaultClass));
            }

            AddAll(model.Materials, nameof(Material));
            AddAll(model.Phases, nameof(Phase));
            AddAll(model.FillPatterns, nameof(FillPatternElement));
            AddAll(model.Views, nameof(View));
            AddAll(model.Families, nameof(Family));
            AddAll(model.Types, null);
            AddAll(model.Elements, null);

            foreach (var element in document.elements.Where(e => e.Name == null))
                element.Name = document.GetElement(element.GetTypeId())?.Name ?? "";
            document.ActiveView = model.ActiveView.HasValue
                ? (View)document.GetElement(new ElementId(model.ActiveView.Value))
                : document.elements.OfType<View>().FirstOrDefault();
            document.selection = (model.Selection ?? new List<int>()).Select(id => new ElementId(id)).ToList();

            foreach (var link in model.Links ?? new List<string>())
                Open(application, Path.Combine(Path.GetDirectoryName(fullPath), link), true);
            return document;
        }

        private static Element Create(Document document, ElementJson entry, string className)
        {
            Element element = NewElement(className);
            element.Id = new ElementId(entry.Id);
            element.Name = entry.Name;
            element.Document = document;
            if (entry.Category.HasValue)
                element.Category = document.categories.FirstOrDefault(c => c.Id.IntegerValue == entry.Category.Value)
                    ?? throw new InvalidDataException($"Element {entry.Id}: category {entry.Category} is not listed in the model.");
            element.typeId = Id(entry.Type) ?? ElementId.InvalidElementId;
            element.createdPhaseId = Id(entry.PhaseCreated);
            element.demolishedPhaseId = Id(entry.PhaseDemolished);
            foreach (var p in entry.Parameters ?? new List<ParameterJson>())
                element.parameters.Add(NewParameter(p));
            foreach (var q in entry.MaterialQuantities ?? new List<QuantityJson>())
                element.quantities.Add((new ElementId(q.Material), q.Area, q.Volume));

            if (element is Material material) material.MaterialClass = entry.MaterialClass;
            if (element is FillPatternElement fillPattern) fillPattern.isSolidFill = entry.Solid;
            if (element is Family family && entry.StructuralMaterialType != null)
                family.StructuralMaterialType = (StructuralMaterialType)Enum.Parse(typeof(StructuralMaterialType), entry.StructuralMaterialType);
            if (element is ElementType type) type.familyName = entry.FamilyName;
            if (element is FamilySymbol symbol) symbol.familyId = Id(entry.Family) ?? ElementId.InvalidElementId;
            if (element is WallType wallType && entry.Kind != null)
                wallType.Kind = (WallKind)Enum.Parse(typeof(WallKind), entry.Kind);
            if (element is HostObjAttributes layered && entry.Layers != null)
                layered.layers = entry.Layers.Select(l => new CompoundStructureLayer(l.Width, new ElementId(l.Material))).ToList();
            if (element is RebarBarType barType) barType.BarDiameter = entry.BarDiameter;
            if (element is Wall wall && (entry.Panels != null || entry.Mullions != null))
                wall.CurtainGrid = new CurtainGrid
                {
                    panelIds = (entry.Panels ?? new List<int>()).Select(id => new ElementId(id)).ToList(),
                    mullionIds = (entry.Mullions ?? new List<int>()).Select(id => new ElementId(id)).ToList(),
                };
            if (element is Part part) part.sourceId = Id(entry.Source) ?? ElementId.InvalidElementId;
            if (element is Rebar rebar)
            {
                rebar.hostId = Id(entry.Host) ?? ElementId.InvalidElementId;
                rebar.TotalLength = entry.TotalLength;
            }
            return element;
        }

        private static ElementId Id(int? id) => id.HasValue ? new ElementId(id.Value) : null;

        private static Element NewElement(string className)
        {
            switch (className)
            {
                case nameof(Material): return new Material();
                case nameof(Phase): return new Phase();
                case nameof(FillPatternElement): return new FillPatternElement();
                case nameof(View): return new View();
                case nameof(View3D): return new View3D();
                case nameof(Family): return new Family();
                case nameof(ElementType): return new ElementType();
                case nameof(WallType): return new WallType();
                case nameof(FloorType): return new FloorType();
                case nameof(CeilingType): return new CeilingType();
                case nameof(RoofType): return new RoofType();
                case nameof(FamilySymbol): return new FamilySymbol();
                case nameof(RebarBarType): return new RebarBarType();
                case nameof(Wall): return new Wall();
                case nameof(Floor): return new Floor();
                case nameof(Ceiling): return new Ceiling();
                case nameof(FootPrintRoof): return new FootPrintRoof();
                case nameof(WallFoundation): return new WallFoundation();
                case nameof(FamilyInstance): return new FamilyInstance();
                case nameof(Panel): return new Panel();
                case nameof(Mullion): return new Mullion();
                case nameof(Part): return new Part();
                case nameof(Rebar): return new Rebar();
                case nameof(Railing): return new Railing();
                case nameof(Duct): return new Duct();
                case nameof(Pipe): return new Pipe();
                case nameof(CableTray): return new CableTray();
                case nameof(Conduit): return new Conduit();
                default: throw new InvalidDataException($"Unknown element class \"{className}\" in the model.");
            }
        }

        private static Parameter NewParameter(ParameterJson p)
        {
            bool hasValue = p.Value != null && p.Value.Type != JTokenType.Null;
            var storage = p.Storage != null ? (StorageType)Enum.Parse(typeof(StorageType), p.Storage)
                : !hasValue ? StorageType.None
                : p.Value.Type == JTokenType.String ? StorageType.String
                : StorageType.Double;
            object value = !hasValue ? null
                : storage == StorageType.Double ? p.Value.ToObject<double>()
                : storage == StorageType.String ? p.Value.ToObject<string>()
                : storage == StorageType.None ? null
                : (object)p.Value.ToObject<int>();
            var builtIn = p.BuiltIn == null ? (BuiltInParameter?)null : (BuiltInParameter)Enum.Parse(typeof(BuiltInParameter), p.BuiltIn);
            return new Parameter(p.Name, builtIn, storage, value, p.Display);
        }

#pragma warning disable CS0649 // filled by the JSON reader
        private class ModelJson
        {
            public string Title;
            public List<CategoryJson> Categories;
            public List<ElementJson> Materials, Phases, FillPatterns, Views, Families, Types, Elements;
            public int? ActiveView;
            public List<int> Selection;
            public List<string> Links;
        }

        private class CategoryJson
        {
            public int Id;
            public string Name;
            public bool HasMaterialQuantities;
        }

        private class ElementJson
        {
            public int Id;
            public string Class, Name, MaterialClass, StructuralMaterialType, FamilyName, Kind;
            public int? Category, Type, PhaseCreated, PhaseDemolished, Family, Source, Host;
            public bool Solid;
            public double BarDiameter, TotalLength;
            public List<ParameterJson> Parameters;
            public List<QuantityJson> MaterialQuantities;
            public List<LayerJson> Layers;
            public List<int> Panels, Mullions;
        }

        private class ParameterJson
        {
            public string Name, BuiltIn, Storage, Display;
            public JToken Value;
        }

        private class QuantityJson
        {
            public int Material;
            public double Area, Volume;
        }

        private class LayerJson
        {
            public int Material;
            public double Width;
        }
#pragma warning restore CS0649
    }
}
