// Stand-in for Autodesk.AutoCAD.DatabaseServices.Group: a named set of entities, kept in the drawing's group
// dictionary (ACAD_GROUP).
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Group : DBObject
    {
        private readonly List<ObjectId> entities = new List<ObjectId>();

        public Group() { }

        public Group(string description, bool selectable)
        {
            Description = description;
            Selectable = selectable;
        }

        /// <summary>The group's name (its key in the group dictionary).</summary>
        public string Name { get => ownerKey; set { RecordChange(); ownerKey = value; } }
        public int NumEntities => entities.Count(id => !id.IsErased);

        public ObjectId[] GetAllEntityIds() => entities.Where(id => !id.IsErased).ToArray();

        public void Append(ObjectId id) { RecordChange(); entities.Add(id); }

        public void Append(ObjectIdCollection ids) { foreach (ObjectId id in ids) Append(id); }

        public void Remove(ObjectId id) { RecordChange(); entities.Remove(id); }

        /// <summary>Whether the entity is in the group.</summary>
        internal bool Has(ObjectId id) => entities.Contains(id);

        public string Description { get; set; }
        public bool Selectable { get; set; }

        /// <summary>Inserts the entities at the given place in the group's list.</summary>
        public void InsertAt(int index, ObjectIdCollection ids)
        {
            RecordChange();
            var list = new List<ObjectId>();
            foreach (ObjectId id in ids) list.Add(id);
            entities.InsertRange(index, list);
        }
    }
}
