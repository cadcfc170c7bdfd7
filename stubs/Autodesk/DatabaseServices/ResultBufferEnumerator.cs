// Stand-in for Autodesk.AutoCAD.DatabaseServices.ResultBufferEnumerator: walks the values of a ResultBuffer.
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Indexes the buffer's own list, so values added mid-walk appear; Current before MoveNext
    /// throws.
    /// </summary>
    public sealed class ResultBufferEnumerator : IEnumerator<TypedValue>
    {
        private readonly IList<TypedValue> values;
        private int index = -1;
        internal ResultBufferEnumerator(IList<TypedValue> values) { this.values = values; }
        public TypedValue Current => values[index];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++index < values.Count;
        public void Reset() => index = -1;
        public void Dispose() { }
    }
}
