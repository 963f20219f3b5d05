// Stand-in for the Revit 2016 API, written from the add-in's calls: extensible storage. Schemas
// are built with a SchemaBuilder and registered for the session when finished (Schema.Lookup finds
// them by GUID); an Entity holds field values of one schema and is stored on an element per schema
// GUID (Element.GetEntity / SetEntity in ExtensibleStorageElement.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB.ExtensibleStorage
{
    public enum AccessLevel { Public, Vendor }

    /// <summary>A finished, unchangeable schema: a GUID, a name and its fields.</summary>
    public class Schema
    {
        private static readonly Dictionary<Guid, Schema> s_registered = new Dictionary<Guid, Schema>();
        private readonly List<Field> m_fields = new List<Field>();

        private Schema(SchemaBuilder builder)
        {
            GUID = builder.Guid;
            SchemaName = builder.Name;
            VendorId = builder.VendorId;
            ReadAccessLevel = builder.ReadAccess;
            WriteAccessLevel = builder.WriteAccess;
            foreach (var fb in builder.Fields) m_fields.Add(new Field(this, fb));
        }

        public Guid GUID { get; }
        internal string SchemaName { get; }
        internal string VendorId { get; }
        internal AccessLevel ReadAccessLevel { get; }
        internal AccessLevel WriteAccessLevel { get; }

        /// <summary>The schema registered in this session with this GUID, or null.</summary>
        public static Schema Lookup(Guid guid)
        {
            lock (s_registered) return s_registered.TryGetValue(guid, out var s) ? s : null;
        }

        /// <summary>The field with this name, or null.</summary>
        public Field GetField(string fieldName) => m_fields.FirstOrDefault(f => f.FieldName == fieldName);

        internal static Schema Register(SchemaBuilder builder)
        {
            lock (s_registered)
            {
                if (s_registered.ContainsKey(builder.Guid))
                    throw new InvalidOperationException("A schema with GUID " + builder.Guid + " already exists.");
                var schema = new Schema(builder);
                s_registered.Add(schema.GUID, schema);
                return schema;
            }
        }
    }

    /// <summary>
    /// Collects a schema's settings and fields. Finish checks them (a name; a vendor id when either
    /// access level is Vendor) and registers the schema; the builder cannot be used afterwards.
    /// </summary>
    public class SchemaBuilder
    {
        internal readonly List<FieldBuilder> Fields = new List<FieldBuilder>();
        private bool m_finished;

        public SchemaBuilder(Guid guid)
        {
            if (guid == Guid.Empty) throw new ArgumentException("The schema GUID is empty.", nameof(guid));
            Guid = guid;
        }

        internal Guid Guid { get; }
        internal string Name { get; private set; }
        internal string VendorId { get; private set; }
        internal AccessLevel ReadAccess { get; private set; } = AccessLevel.Public;
        internal AccessLevel WriteAccess { get; private set; } = AccessLevel.Public;

        public SchemaBuilder SetReadAccessLevel(AccessLevel readAccessLevel)
        {
            CheckOpen();
            ReadAccess = readAccessLevel;
            return this;
        }

        public SchemaBuilder SetWriteAccessLevel(AccessLevel writeAccessLevel)
        {
            CheckOpen();
            WriteAccess = writeAccessLevel;
            return this;
        }

        public SchemaBuilder SetVendorId(string vendorId)
        {
            CheckOpen();
            if (string.IsNullOrEmpty(vendorId)) throw new ArgumentException("The vendor id is empty.", nameof(vendorId));
            VendorId = vendorId;
            return this;
        }

        public SchemaBuilder SetSchemaName(string schemaName)
        {
            CheckOpen();
            if (string.IsNullOrEmpty(schemaName)) throw new ArgumentException("The schema name is empty.", nameof(schemaName));
            Name = schemaName;
            return this;
        }

        /// <summary>A field holding one value of valueType.</summary>
        public FieldBuilder AddSimpleField(string fieldName, Type fieldType) => AddField(fieldName, fieldType, false);

        /// <summary>A field holding a list of values of valueType.</summary>
        public FieldBuilder AddArrayField(string fieldName, Type fieldType) => AddField(fieldName, fieldType, true);

        public Schema Finish()
        {
            CheckOpen();
            if (string.IsNullOrEmpty(Name)) throw new InvalidOperationException("The schema has no name.");
            if ((ReadAccess == AccessLevel.Vendor || WriteAccess == AccessLevel.Vendor) && string.IsNullOrEmpty(VendorId))
                throw new InvalidOperationException("A schema with vendor access needs a vendor id.");
            var schema = Schema.Register(this);
            m_finished = true;
            return schema;
        }

        private FieldBuilder AddField(string fieldName, Type fieldType, bool isArray)
        {
            CheckOpen();
            if (string.IsNullOrEmpty(fieldName)) throw new ArgumentException("The field name is empty.", nameof(fieldName));
            if (fieldType == null) throw new ArgumentNullException(nameof(fieldType));
            if (Fields.Any(f => f.FieldName == fieldName)) throw new ArgumentException("The schema already has a field named '" + fieldName + "'.");
            var fb = new FieldBuilder(fieldName, fieldType, isArray);
            Fields.Add(fb);
            return fb;
        }

        private void CheckOpen()
        {
            if (m_finished) throw new InvalidOperationException("The schema is already finished.");
        }
    }

    public class FieldBuilder
    {
        internal FieldBuilder(string fieldName, Type valueType, bool isArray)
        {
            FieldName = fieldName; ValueType = valueType; IsArray = isArray;
        }

        internal string FieldName { get; }
        internal Type ValueType { get; }
        internal bool IsArray { get; }
        internal string Documentation { get; private set; } = "";

        public FieldBuilder SetDocumentation(string documentation)
        {
            Documentation = documentation ?? "";
            return this;
        }
    }

    /// <summary>One field of a schema: a single value, or a list of values, of ValueType.</summary>
    public class Field
    {
        internal Field(Schema schema, FieldBuilder builder)
        {
            Schema = schema;
            FieldName = builder.FieldName;
            ValueType = builder.ValueType;
            IsArray = builder.IsArray;
            Documentation = builder.Documentation;
        }

        internal Schema Schema { get; }
        internal string FieldName { get; }
        internal Type ValueType { get; }
        internal string Documentation { get; }
        internal bool IsArray { get; }
    }

    /// <summary>
    /// Field values of one schema. An entity made without a schema (what GetEntity gives for an
    /// element holding none) is not valid: its Schema is null and it has no values to read or set.
    /// Values are copied in and out, so a list read back is not the list stored.
    /// </summary>
    public class Entity
    {
        private readonly Dictionary<string, object> m_values = new Dictionary<string, object>();

        internal Entity() { }

        public Entity(Schema schema)
        {
            Schema = schema ?? throw new ArgumentNullException(nameof(schema));
        }

        public Schema Schema { get; }

        /// <summary>
        /// The field's value; for a field never set, an empty string, an empty list or the type's
        /// default. T is the value type for a simple field and IList of it for an array field.
        /// </summary>
        public T Get<T>(Field field)
        {
            CheckField(field, typeof(T));
            if (m_values.TryGetValue(field.FieldName, out var value)) return (T)Copy(field, value);
            if (field.IsArray) return (T)Copy(field, null);
            if (typeof(T) == typeof(string)) return (T)(object)"";
            return default(T);
        }

        public void Set<T>(Field field, T value)
        {
            CheckField(field, typeof(T));
            if (value == null) throw new ArgumentNullException(nameof(value));
            m_values[field.FieldName] = Copy(field, value);
        }

        internal Entity Clone()
        {
            var e = Schema == null ? new Entity() : new Entity(Schema);
            foreach (var kv in m_values) e.m_values[kv.Key] = Copy(Schema.GetField(kv.Key), kv.Value);
            return e;
        }

        private void CheckField(Field field, Type requested)
        {
            if (Schema == null) throw new InvalidOperationException("The entity is not valid: it has no schema.");
            if (field == null) throw new ArgumentNullException(nameof(field));
            if (field.Schema != Schema) throw new ArgumentException("The field '" + field.FieldName + "' is not in the entity's schema.");
            Type expected = field.IsArray ? typeof(IList<>).MakeGenericType(field.ValueType) : field.ValueType;
            if (requested != expected)
                throw new ArgumentException("The field '" + field.FieldName + "' holds " + expected.Name + ", not " + requested.Name + ".");
        }

        /// <summary>A list value is copied into a new List of the field's type; a single value is kept.</summary>
        private static object Copy(Field field, object value)
        {
            if (!field.IsArray) return value;
            var list = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(field.ValueType));
            if (value != null) foreach (var item in (IEnumerable)value) list.Add(item);
            return list;
        }
    }
}
