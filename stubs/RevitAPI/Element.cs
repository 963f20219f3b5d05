// Stand-in for the Revit 2016 API, written from the add-in's calls: elements, their ids and their
// parameters, held in memory by a Document. Members follow the callers' names and signatures.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public class APIObject : IDisposable
    {
        public void Dispose() { }
    }

    /// <summary>An element id compares by its integer value.</summary>
    public class ElementId : IEquatable<ElementId>, IComparable<ElementId>
    {
        public ElementId(int id) { IntegerValue = id; }

        public int IntegerValue { get; }

        public static ElementId InvalidElementId { get; } = new ElementId(-1);

        public bool Equals(ElementId other) => !(other is null) && other.IntegerValue == IntegerValue;
        public override bool Equals(object obj) => Equals(obj as ElementId);
        public override int GetHashCode() => IntegerValue;
        public int CompareTo(ElementId other) => other is null ? 1 : IntegerValue.CompareTo(other.IntegerValue);
        public override string ToString() => IntegerValue.ToString();

        public static bool operator ==(ElementId a, ElementId b) => a is null ? b is null : a.Equals(b);
        public static bool operator !=(ElementId a, ElementId b) => !(a == b);
    }

    /// <summary>
    /// Base of every element. The protected constructor registers the element in its document,
    /// which gives it the next id and a unique id. Built-in parameters exist on every element and
    /// are created on first use (storage type from ParameterTable); named parameters come from
    /// parameter bindings of the element's category, or are added by the stand-in itself.
    /// </summary>
    public partial class Element : IDisposable
    {
        private readonly Dictionary<BuiltInParameter, Parameter> m_builtIn = new Dictionary<BuiltInParameter, Parameter>();
        private readonly List<Parameter> m_named = new List<Parameter>();
        private string m_name = "";

        protected Element(Document document)
        {
            Document = document ?? throw new ArgumentNullException(nameof(document));
            document.Register(this);
        }

        public Document Document { get; }
        public ElementId Id { get; internal set; }
        public string UniqueId { get; internal set; }
        public virtual string Name { get => m_name; set => m_name = value ?? ""; }
        public Category Category { get; internal set; }
        public Location Location { get; internal set; }
        public bool Pinned { get; set; }

        /// <summary>The built-in parameter, created on first use; none for INVALID.</summary>
        public Parameter Parameter(BuiltInParameter parameterId)
        {
            if (parameterId == BuiltInParameter.INVALID) return null;
            if (!m_builtIn.TryGetValue(parameterId, out var p))
            {
                p = new Parameter(this, new InternalDefinition(parameterId));
                BindParameter(p, parameterId);
                m_builtIn.Add(parameterId, p);
            }
            return p;
        }

        /// <summary>The same as Parameter(BuiltInParameter); the add-in uses both spellings.</summary>
        public Parameter get_Parameter(BuiltInParameter parameterId) => Parameter(parameterId);

        /// <summary>The first named parameter with this name (case-sensitive), or null.</summary>
        public Parameter LookupParameter(string name)
        {
            EnsureBoundParameters();
            return m_named.FirstOrDefault(p => p.Definition.Name == name);
        }

        /// <summary>The named parameters, then the built-in parameters used so far.</summary>
        public ParameterSet Parameters
        {
            get
            {
                EnsureBoundParameters();
                var set = new ParameterSet();
                foreach (var p in m_named) set.Insert(p);
                foreach (var p in m_builtIn.Values) set.Insert(p);
                return set;
            }
        }

        /// <summary>The materials held by the element's material parameters (built-in and named), once each.</summary>
        public virtual ICollection<ElementId> GetMaterialIds(bool returnPaintMaterials)
        {
            var ids = new List<ElementId>();
            foreach (var p in m_builtIn.Values.Concat(m_named).Where(x => x.Definition.ParameterType == ParameterType.Material))
            {
                var id = p.AsElementId();
                if (Document.GetElement(id) is Material && !ids.Contains(id)) ids.Add(id);
            }
            return ids;
        }

        /// <summary>True when the element goes if any of these go (see Document.Delete).</summary>
        internal virtual bool DependsOn(ISet<Element> deleted) => false;

        /// <summary>Lets a subclass tie a built-in parameter to its own state (Parameter.Bind).</summary>
        internal virtual void BindParameter(Parameter parameter, BuiltInParameter parameterId) { }

        /// <summary>
        /// Not in Revit's API: for a host (test or example) to give an element, such as a family
        /// type, the named parameters its family file would bring (there are no family files here).
        /// Adds a parameter of the definition (e.g. from Definitions.Create with ParameterType.Length)
        /// unless one of that name exists, and gives the element's parameter of that name.
        /// </summary>
        public Parameter AddParameter(Definition definition)
        {
            if (definition == null) throw new ArgumentNullException(nameof(definition));
            var p = m_named.FirstOrDefault(x => x.Definition.Name == definition.Name);
            if (p == null)
            {
                p = new Parameter(this, definition);
                m_named.Add(p);
            }
            return p;
        }

        /// <summary>Copies every parameter value onto another element (used by Duplicate).</summary>
        internal void CopyParametersTo(Element target)
        {
            foreach (var kv in m_builtIn) target.Parameter(kv.Key).CopyValueFrom(kv.Value);
            foreach (var p in m_named) target.AddParameter(p.Definition).CopyValueFrom(p);
        }

        private void EnsureBoundParameters()
        {
            if (Category == null) return;
            foreach (var def in Document.ParameterBindings.DefinitionsFor(Category)) AddParameter(def);
        }

        public void Dispose() { }
    }
}
