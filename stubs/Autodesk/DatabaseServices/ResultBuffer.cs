// Stand-in for Autodesk.AutoCAD.DatabaseServices.ResultBuffer: a list of typed values (extended data, Xrecord
// data, selection filters, LISP arguments and results).
using System;
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class ResultBuffer : IEnumerable<TypedValue>, IEnumerable, IDisposable
    {
        private readonly List<TypedValue> values = new List<TypedValue>();

        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { if (values != null) this.values.AddRange(values); }

        public void Add(TypedValue value) => values.Add(value);
        public void Add(object value) => values.Add((TypedValue)value);
        public TypedValue[] AsArray() => values.ToArray();

        public ResultBufferEnumerator GetEnumerator() => new ResultBufferEnumerator(values);
        IEnumerator<TypedValue> IEnumerable<TypedValue>.GetEnumerator() => values.GetEnumerator();
        /// <summary>As the host's wrapper: true once disposed, and for an empty buffer (which holds no native list).</summary>
        public bool IsDisposed => disposed || values.Count == 0;
        IEnumerator IEnumerable.GetEnumerator() => values.GetEnumerator();
        private bool disposed;
        public void Dispose() => disposed = true;

        public override string ToString() => "(" + string.Join(" ", values) + ")";
    }
}
