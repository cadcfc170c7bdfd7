// Stand-in for Autodesk.AutoCAD.DatabaseServices.SymbolTableEnumerator: walks a symbol table's record ids.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Forwards every call to an enumerator over a copied list of ids.
    /// </summary>
    public sealed class SymbolTableEnumerator : IEnumerator<ObjectId>, IEnumerator
    {
        private readonly IEnumerator<ObjectId> inner;
        internal SymbolTableEnumerator(IEnumerator<ObjectId> inner) { this.inner = inner; }

        public ObjectId Current => inner.Current;
        object IEnumerator.Current => Current;
        public bool MoveNext() => inner.MoveNext();
        public void Reset() => inner.Reset();
        public void Dispose() => inner.Dispose();
    }
}
