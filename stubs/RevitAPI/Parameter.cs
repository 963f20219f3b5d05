// Stand-in for the Revit 2016 API, written from the add-in's calls: parameters and their values,
// definitions, parameter sets, shared-parameter file objects and parameter bindings.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public enum StorageType { None, Integer, Double, String, ElementId }

    /// <summary>
    /// One value of an element. The storage type comes from the definition and does not change;
    /// Set with a value of another kind returns False (a Double parameter also takes an Integer).
    /// A new parameter holds 0, 0.0, an empty string or InvalidElementId, and has no value until set.
    /// </summary>
    public class Parameter : APIObject
    {
        private int m_int;
        private double m_double;
        private string m_string = "";
        private ElementId m_id = ElementId.InvalidElementId;
        private Func<object> m_get;
        private Action<object> m_set;

        internal Parameter(Element element, Definition definition)
        {
            Element = element;
            Definition = definition;
        }

        internal Element Element { get; }
        public Definition Definition { get; }
        public StorageType StorageType => Definition.StorageType;
        /// <summary>
        /// Always false in this stub; in Revit, read-only parameters, such as computed ones, report
        /// true and cannot be set.
        /// </summary>
        public bool IsReadOnly => false;
        public bool HasValue { get; private set; }

        public int AsInteger() => m_get != null && StorageType == StorageType.Integer ? (int)m_get() : m_int;
        public double AsDouble() => m_get != null && StorageType == StorageType.Double ? (double)m_get() : m_double;
        public string AsString() => StorageType == StorageType.String ? m_string : null;
        public ElementId AsElementId() => m_id;

        public bool Set(int value)
        {
            if (StorageType == StorageType.Double) return Set((double)value);
            if (StorageType != StorageType.Integer) return false;
            m_int = value; HasValue = true; m_set?.Invoke(value); return true;
        }
        public bool Set(double value)
        {
            if (StorageType != StorageType.Double) return false;
            m_double = value; HasValue = true; m_set?.Invoke(value); return true;
        }
        public bool Set(string value)
        {
            if (StorageType != StorageType.String) return false;
            m_string = value ?? ""; HasValue = true; return true;
        }
        public bool Set(ElementId value)
        {
            if (StorageType != StorageType.ElementId || value is null) return false;
            m_id = value; HasValue = true; return true;
        }

        /// <summary>Ties an Integer or Double parameter to state held elsewhere: reads get, writes also set.</summary>
        internal void Bind(Func<object> get, Action<object> set)
        {
            m_get = get; m_set = set; HasValue = true;
        }

        internal void CopyValueFrom(Parameter other)
        {
            if (m_get != null) return;
            m_int = other.m_int; m_double = other.m_double; m_string = other.m_string; m_id = other.m_id;
            HasValue = other.HasValue;
        }
    }

    public class Definition : APIObject
    {
        internal Definition(string name, StorageType storageType, ParameterType parameterType, BuiltInParameterGroup group)
        {
            Name = name; StorageType = storageType; ParameterType = parameterType; ParameterGroup = group;
        }
        public string Name { get; }
        public ParameterType ParameterType { get; }
        public BuiltInParameterGroup ParameterGroup { get; }
        internal StorageType StorageType { get; }

        internal static StorageType StorageOf(ParameterType type)
        {
            switch (type)
            {
                case ParameterType.Text: return StorageType.String;
                case ParameterType.Material: return StorageType.ElementId;
                // Every parameter type other than Text and Material is stored as Double here; in
                // Revit some types are stored differently, for example Yes/No parameters are
                // stored as Integer.
                default: return StorageType.Double;
            }
        }
    }

    /// <summary>The definition of a built-in parameter: its name is the enum member's name.</summary>
    public class InternalDefinition : Definition
    {
        /// <summary>
        /// In Revit the name is the parameter's user-visible, localized name, and built-in
        /// parameters carry their real parameter type and group, not Invalid and INVALID.
        /// </summary>
        internal InternalDefinition(BuiltInParameter bip)
            : base(bip.ToString(), ParameterTable.StorageOf(bip),
                   ParameterTable.IsMaterial(bip) ? ParameterType.Material : ParameterType.Invalid,
                   ParameterTable.IsMaterial(bip) ? BuiltInParameterGroup.PG_MATERIALS : BuiltInParameterGroup.INVALID)
        {
            BuiltInParameter = bip;
        }
        internal BuiltInParameter BuiltInParameter { get; }
    }

    /// <summary>A definition from a shared parameter file.</summary>
    public class ExternalDefinition : Definition
    {
        internal ExternalDefinition(ExternalDefinitionCreationOptions options, DefinitionGroup group)
            : base(options.Name, StorageOf(options.Type), options.Type, BuiltInParameterGroup.INVALID)
        {
            OwnerGroup = group;
            // A new random GUID is given to every definition in this stub, so the same name gives
            // a different GUID each time it is created; Revit takes the GUID from the creation
            // options when one is supplied there.
            GUID = Guid.NewGuid();
            Visible = options.Visible;
            UserModifiable = options.UserModifiable;
        }
        internal DefinitionGroup OwnerGroup { get; }
        internal Guid GUID { get; }
        internal bool Visible { get; }
        internal bool UserModifiable { get; }
    }

    public class ExternalDefinitionCreationOptions
    {
        public ExternalDefinitionCreationOptions(string name, ParameterType type) { Name = name; Type = type; }
        public string Name { get; set; }
        public ParameterType Type { get; set; }
        public bool Visible { get; set; } = true;
        public bool UserModifiable { get; set; } = true;
    }

    /// <summary>
    /// A shared parameter file, kept in memory for the session under its path (no file is read or
    /// written): opening the same path again gives the same groups and definitions.
    /// </summary>
    public class DefinitionFile : APIObject
    {
        internal DefinitionFile(string filename) { Filename = filename; Groups = new DefinitionGroups(this); }
        internal string Filename { get; }
        public DefinitionGroups Groups { get; }
    }

    public class DefinitionGroups : APIObject
    {
        private readonly List<DefinitionGroup> m_groups = new List<DefinitionGroup>();
        internal DefinitionGroups(DefinitionFile file) { File = file; }
        internal DefinitionFile File { get; }

        /// <summary>The group with this name, or null.</summary>
        public DefinitionGroup this[string name] => m_groups.FirstOrDefault(g => g.Name == name);

        public DefinitionGroup Create(string name)
        {
            if (this[name] != null) throw new ArgumentException("A group named '" + name + "' already exists.");
            var g = new DefinitionGroup(name);
            m_groups.Add(g);
            return g;
        }
    }

    public class DefinitionGroup : APIObject
    {
        internal DefinitionGroup(string name) { Name = name; Definitions = new Definitions(this); }
        public string Name { get; }
        public Definitions Definitions { get; }
    }

    public class Definitions : APIObject
    {
        private readonly List<Definition> m_defs = new List<Definition>();
        private readonly DefinitionGroup m_group;
        internal Definitions(DefinitionGroup group) { m_group = group; }

        /// <summary>The definition with this name, or null.</summary>
        public Definition this[string name] => m_defs.FirstOrDefault(d => d.Name == name);

        public Definition Create(ExternalDefinitionCreationOptions options)
        {
            if (this[options.Name] != null) throw new ArgumentException("A definition named '" + options.Name + "' already exists.");
            var d = new ExternalDefinition(options, m_group);
            m_defs.Add(d);
            return d;
        }
    }

    public class Binding : APIObject { }

    public class ElementBinding : Binding
    {
        internal ElementBinding(CategorySet categories) { Categories = categories; }
        public CategorySet Categories { get; }
    }

    public class InstanceBinding : ElementBinding
    {
        internal InstanceBinding(CategorySet categories) : base(categories) { }
    }

    /// <summary>
    /// The document's parameter bindings: every element whose category is in a binding's category
    /// set has a named parameter for the bound definition (looked up when the element's named
    /// parameters are read, so elements made later get it too).
    /// </summary>
    public class BindingMap : APIObject
    {
        private readonly List<KeyValuePair<Definition, ElementBinding>> m_map = new List<KeyValuePair<Definition, ElementBinding>>();

        /// <summary>False when the definition is already bound.</summary>
        public bool Insert(Definition key, Binding item)
        {
            if (key == null || !(item is ElementBinding eb)) throw new ArgumentNullException(key == null ? "key" : "item");
            if (m_map.Any(kv => kv.Key == key)) return false;
            m_map.Add(new KeyValuePair<Definition, ElementBinding>(key, eb));
            return true;
        }

        internal IEnumerable<Definition> DefinitionsFor(Category category) =>
            m_map.Where(kv => kv.Value.Categories.Contains(category)).Select(kv => kv.Key);
    }

    public class APISet : APIObject, IEnumerable
    {
        internal readonly ArrayList Items = new ArrayList();
        internal bool IsEmpty => Items.Count == 0;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class CategorySet : APISet
    {
        public bool Insert(Category item)
        {
            if (item == null || Items.Contains(item)) return false;
            Items.Add(item); return true;
        }
        internal bool Contains(Category item) => Items.Contains(item);
    }

    public class ElementSet : APISet { }

    public class ParameterSet : APISet
    {
        internal void Insert(Parameter p) => Items.Add(p);
        public ParameterSetIterator ForwardIterator() => new ParameterSetIterator(Items);
    }

    /// <summary>Walks a parameter set: Reset, then MoveNext before each Current.</summary>
    public class ParameterSetIterator : APIObject, IEnumerator
    {
        private readonly ArrayList m_items;
        private int m_pos = -1;
        internal ParameterSetIterator(ArrayList items) { m_items = items; }
        public object Current => m_pos >= 0 && m_pos < m_items.Count ? m_items[m_pos] : null;
        public bool MoveNext() { if (m_pos < m_items.Count) m_pos++; return m_pos < m_items.Count; }
        public void Reset() { m_pos = -1; }
    }
}

namespace Autodesk.Revit.DB
{
    /// <summary>The storage type of each built-in parameter, from how the add-in reads and writes it.</summary>
    internal static class ParameterTable
    {
        private static readonly HashSet<BuiltInParameter> s_ids = new HashSet<BuiltInParameter>
        {
            BuiltInParameter.FAMILY_BASE_LEVEL_PARAM, BuiltInParameter.FAMILY_TOP_LEVEL_PARAM,
            BuiltInParameter.INSTANCE_REFERENCE_LEVEL_PARAM, BuiltInParameter.STRUCTURAL_ATTACHMENT_START_LEVEL_REFERENCE,
            BuiltInParameter.STRUCTURAL_ATTACHMENT_END_LEVEL_REFERENCE, BuiltInParameter.LOAD_CASE_CATEGORY,
            BuiltInParameter.STANDARD_MATERIAL, BuiltInParameter.STRUCTURAL_MATERIAL_PARAM,
            BuiltInParameter.WALL_BASE_CONSTRAINT, BuiltInParameter.WALL_HEIGHT_TYPE,
        };

        private static readonly HashSet<BuiltInParameter> s_strings = new HashSet<BuiltInParameter>
        {
            BuiltInParameter.ALL_MODEL_COMMENTS, BuiltInParameter.RBS_COMMENTS_PARAM,
            BuiltInParameter.STRUCTURAL_CAMBER, BuiltInParameter.STRUCTURAL_NUMBER_OF_STUDS,
        };

        private static readonly HashSet<BuiltInParameter> s_integers = new HashSet<BuiltInParameter>
        {
            BuiltInParameter.SLANTED_COLUMN_TYPE_PARAM, BuiltInParameter.MODEL_UPGRADE_OVERRIDE,
            BuiltInParameter.STRUCTURAL_SECTION_COMMON_REFERENCE_LEVEL_PARAM, BuiltInParameter.STRUCTURAL_SECTION_COMMON_REFERENCE_LEVEL_PARAM_END,
            BuiltInParameter.PHY_MATERIAL_PARAM_TYPE, BuiltInParameter.PHY_MATERIAL_PARAM_BEHAVIOR, BuiltInParameter.PHY_MATERIAL_PARAM_LIGHT_WEIGHT,
            BuiltInParameter.MATERIAL_PARAM_STRUCTURAL_MATERIAL_TYPE, BuiltInParameter.MATERIAL_PARAM_STRUCTURAL_BEHAVIOR,
            BuiltInParameter.MATERIAL_PARAM_LIGHT_WEIGHT, BuiltInParameter.PROPERTY_SET_ASSET_CLASS,
            BuiltInParameter.INSTANCE_HEAD_OFFSET_PARAM,
            (BuiltInParameter)(-1015001), // the area load's distribution, set to 0 (modImport.AreaLoadsWallsAndFloors.vb)
        };

        /// <summary>
        /// Revit knows each built-in parameter's storage type. This stub instead infers it from the
        /// lists above and from name patterns, and falls back to Double, so a parameter not listed
        /// may get a storage type other than Revit's.
        /// </summary>
        internal static StorageType StorageOf(BuiltInParameter bip)
        {
            if (s_ids.Contains(bip)) return StorageType.ElementId;
            if (s_strings.Contains(bip)) return StorageType.String;
            string name = bip.ToString();
            // release flags and types, justifications
            if (s_integers.Contains(bip) || name.Contains("_RELEASE_") || name.EndsWith("JUSTIFICATION")) return StorageType.Integer;
            return StorageType.Double;
        }

        internal static bool IsMaterial(BuiltInParameter bip) =>
            bip == BuiltInParameter.STANDARD_MATERIAL || bip == BuiltInParameter.STRUCTURAL_MATERIAL_PARAM;
    }
}
