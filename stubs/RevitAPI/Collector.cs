// Stand-in for the host program's API (Revit: element collector and filters), not the real thing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    /// <summary>Starts with every element of the document in model-file order; each Where/Of call
    /// narrows this same collector and returns it.</summary>
    public class FilteredElementCollector : IEnumerable<Element>
    {
        private List<Element> current;

        public FilteredElementCollector(Document document) { current = document.elements.ToList(); }

        public FilteredElementCollector WhereElementIsNotElementType()
        {
            current = current.Where(e => !(e is ElementType)).ToList();
            return this;
        }

        public FilteredElementCollector WherePasses(ElementFilter filter)
        {
            current = current.Where(filter.Passes).ToList();
            return this;
        }

        public FilteredElementCollector OfCategory(BuiltInCategory category) => WherePasses(new ElementCategoryFilter(category));
        public FilteredElementCollector OfClass(Type type) => WherePasses(new ElementClassFilter(type));

        /// <summary>A new List(Of Element) on each call.</summary>
        public IList<Element> ToElements() => current.ToList();

        public IEnumerator<Element> GetEnumerator() => current.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class ElementFilter
    {
        internal abstract bool Passes(Element element);
    }

    public class ElementCategoryFilter : ElementFilter
    {
        private readonly int categoryId;
        public ElementCategoryFilter(BuiltInCategory category) { categoryId = (int)category; }
        internal override bool Passes(Element element) => element.Category?.Id.IntegerValue == categoryId;
    }

    /// <summary>Passes elements of the class or of a subclass.</summary>
    public class ElementClassFilter : ElementFilter
    {
        private readonly Type type;
        public ElementClassFilter(Type type) { this.type = type; }
        internal override bool Passes(Element element) => type.IsInstanceOfType(element);
    }

    public class LogicalOrFilter : ElementFilter
    {
        private readonly List<ElementFilter> filters;
        public LogicalOrFilter(IList<ElementFilter> filters) { this.filters = filters.ToList(); }
        internal override bool Passes(Element element) => filters.Any(f => f.Passes(element));
    }

    public class LogicalAndFilter : ElementFilter
    {
        private readonly ElementFilter first, second;
        public LogicalAndFilter(ElementFilter filter1, ElementFilter filter2) { first = filter1; second = filter2; }
        internal override bool Passes(Element element) => first.Passes(element) && second.Passes(element);
    }

    /// <summary>Only the two statuses the add-in asks for; an element in any other status fails.</summary>
    public enum ElementOnPhaseStatus { Existing, New }

    /// <summary>Phase order is the order of the model file's phases. An element is New in the phase
    /// it is created in and Existing in later phases until the phase it is demolished in.</summary>
    public class ElementPhaseStatusFilter : ElementFilter
    {
        private readonly ElementId phaseId;
        private readonly List<ElementOnPhaseStatus> statuses;

        public ElementPhaseStatusFilter(ElementId phaseId, ICollection<ElementOnPhaseStatus> phaseStatuses)
        {
            this.phaseId = phaseId;
            statuses = phaseStatuses.ToList();
        }

        internal override bool Passes(Element element)
        {
            var phases = element.Document.phases;
            int phase = phases.FindIndex(p => p.Id.Equals(phaseId));
            int created = phases.FindIndex(p => p.Id.Equals(element.createdPhaseId));
            int demolished = phases.FindIndex(p => p.Id.Equals(element.demolishedPhaseId));
            if (phase < 0 || created < 0 || created > phase || (demolished >= 0 && demolished <= phase)) return false;
            return statuses.Contains(created == phase ? ElementOnPhaseStatus.New : ElementOnPhaseStatus.Existing);
        }
    }

    // Parameter rules are not modelled: these only compile.
    public class ElementParameterFilter : ElementFilter
    {
        public ElementParameterFilter(FilterRule rule) { }
        internal override bool Passes(Element element) => throw StandIn.NotModelled("Parameter filters");
    }

    public class ParameterValueProvider
    {
        public ParameterValueProvider(ElementId parameter) { }
    }

    public class FilterNumericRuleEvaluator { }

    public class FilterNumericEquals : FilterNumericRuleEvaluator { }

    public class FilterRule { }

    public class FilterElementIdRule : FilterRule
    {
        public FilterElementIdRule(ParameterValueProvider valueProvider, FilterNumericRuleEvaluator evaluator, ElementId ruleValue) { }
    }
}
