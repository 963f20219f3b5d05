// Stand-in for the Revit 2016 API, written from the add-in's calls: the element members of
// extensible storage (an entity per schema GUID on each element).
using System;
using System.Collections.Generic;
using Autodesk.Revit.DB.ExtensibleStorage;

namespace Autodesk.Revit.DB
{
    public partial class Element
    {
        private readonly Dictionary<Guid, Entity> m_entities = new Dictionary<Guid, Entity>();

        /// <summary>
        /// A copy of the entity of this schema stored on the element, or an entity with no schema
        /// when the element holds none.
        /// </summary>
        public Entity GetEntity(Schema schema)
        {
            if (schema == null) throw new ArgumentNullException(nameof(schema));
            return m_entities.TryGetValue(schema.GUID, out var e) ? e.Clone() : new Entity();
        }

        /// <summary>Stores a copy of the entity, replacing any earlier one of the same schema.</summary>
        public void SetEntity(Entity entity)
        {
            if (entity == null) throw new ArgumentNullException(nameof(entity));
            if (entity.Schema == null) throw new ArgumentException("The entity has no schema.", nameof(entity));
            m_entities[entity.Schema.GUID] = entity.Clone();
        }
    }
}
