// Stand-in for Autodesk.AutoCAD.DatabaseServices.Group: a named set of entities, kept in the drawing's group
// dictionary (ACAD_GROUP).
using System.Collections.Generic;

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
