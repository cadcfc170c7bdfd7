// Stand-in for Autodesk.AutoCAD.DatabaseServices.IdMapping: which copied object stands for which original.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class IdMapping : IEnumerable<IdPair>, System.IDisposable
    {
        private readonly List<IdPair> pairs = new List<IdPair>();
        public void Add(IdPair pair) => pairs.Add(pair);
        public IdPair this[ObjectId key] => pairs.Find(p => p.Key == key);
        public bool Contains(ObjectId key) => pairs.Exists(p => p.Key == key);
        public IEnumerator<IdPair> GetEnumerator() => pairs.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => pairs.GetEnumerator();
        /// <summary>
        /// Dispose does nothing in this stub, whereas the host's IdMapping releases its native
        /// mapping.
        /// </summary>
        public void Dispose() { }
    }
}
