// Stand-in for Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection: a list of object ids.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ObjectIdCollection : IEnumerable<ObjectId>, IEnumerable, System.IDisposable
    {
        private readonly List<ObjectId> ids = new List<ObjectId>();

        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] values) { ids.AddRange(values); }

        public int Count => ids.Count;
        public ObjectId this[int index] { get => ids[index]; set => ids[index] = value; }

        public int Add(ObjectId id) { ids.Add(id); return ids.Count - 1; }
        public void AddRange(ObjectId[] values) => ids.AddRange(values);
        public bool Contains(ObjectId id) => ids.Contains(id);
        public int IndexOf(ObjectId id) => ids.IndexOf(id);
        public void Insert(int index, ObjectId id) => ids.Insert(index, id);
        public void Remove(ObjectId id) => ids.Remove(id);
        public void RemoveAt(int index) => ids.RemoveAt(index);
        public void Clear() => ids.Clear();
        public void CopyTo(ObjectId[] array, int index) => ids.CopyTo(array, index);

        public IEnumerator<ObjectId> GetEnumerator() => ids.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => ids.GetEnumerator();
        /// <summary>
        /// Does nothing, so the list stays usable afterwards, whereas AutoCAD's collection frees
        /// its native list when disposed.
        /// </summary>
        public void Dispose() { }
    }
}
