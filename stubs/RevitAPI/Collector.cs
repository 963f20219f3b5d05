// Stand-in for the Revit 2016 API, written from the add-in's calls: FilteredElementCollector and
// the element filters it takes.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public abstract class ElementFilter : APIObject
    {
        internal abstract bool Passes(Element element);
    }

    public abstract class ElementQuickFilter : ElementFilter { }
    public abstract class ElementLogicalFilter : ElementFilter { }

    /// <summary>Passes elements of exactly this class (not of classes derived from it).</summary>
    public class ElementClassFilter : ElementQuickFilter
    {
        private readonly Type m_type;
        public ElementClassFilter(Type type) { m_type = type ?? throw new ArgumentNullException(nameof(type)); }
        internal override bool Passes(Element element) => element.GetType() == m_type;
    }

    public class ElementCategoryFilter : ElementQuickFilter
    {
        private readonly int m_category;
        public ElementCategoryFilter(BuiltInCategory category) { m_category = (int)category; }
        internal override bool Passes(Element element) => element.Category != null && element.Category.Id.IntegerValue == m_category;
    }

    public class LogicalAndFilter : ElementLogicalFilter
    {
        private readonly ElementFilter m_a, m_b;
        public LogicalAndFilter(ElementFilter filter1, ElementFilter filter2) { m_a = filter1; m_b = filter2; }
        internal override bool Passes(Element element) => m_a.Passes(element) && m_b.Passes(element);
    }

    /// <summary>
    /// The elements of a document, or of the given ids in it, narrowed by each filter applied. The
    /// filter methods narrow this collector and return it.
    /// </summary>
    public class FilteredElementCollector : IEnumerable<Element>
    {
        private IEnumerable<Element> m_elements;

        public FilteredElementCollector(Document document)
        {
            m_elements = document.Elements.ToList();
        }

        public FilteredElementCollector(Document document, ICollection<ElementId> elementIds)
        {
            if (elementIds == null) throw new ArgumentNullException(nameof(elementIds));
            m_elements = elementIds.Select(document.GetElement).Where(e => e != null).ToList();
        }

        public FilteredElementCollector WherePasses(ElementFilter filter)
        {
            m_elements = m_elements.Where(filter.Passes).ToList();
            return this;
        }

        public FilteredElementCollector OfClass(Type type) => WherePasses(new ElementClassFilter(type));

        public FilteredElementCollector WhereElementIsNotElementType()
        {
            m_elements = m_elements.Where(e => !(e is ElementType)).ToList();
            return this;
        }

        public ICollection<ElementId> ToElementIds() => m_elements.Select(e => e.Id).ToList();

        public IEnumerator<Element> GetEnumerator() => m_elements.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
