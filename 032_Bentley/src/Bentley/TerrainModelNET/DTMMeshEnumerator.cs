/*
 * Wraps a native mesh enumerator so managed code can walk its output as PolyfaceHeader meshes with
 * foreach. The outer object keeps a native enumerator pointer and a release marshaller and
 * forwards the triangle limit to the native side. Each GetEnumerator call gets a nested Enumerator
 * holding those same pointers. An explicit Dispose goes through DisposeNative and suppresses
 * finalization, while the finalizer path releases the native reference through the marshaller.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using System.Collections.Generic;
using System.Collections;

#pragma warning disable CS1591

namespace Bentley.TerrainModelNET
{
unsafe public partial class DTMMeshEnumerator: IEnumerable<PolyfaceHeader>, IDisposable
    {
    DTM m_dtm;
    ReleaseMarshaller* m_marshaller;
    Bentley.TerrainModel.DTMMeshEnumerator* m_native;
    void FinalizeNative() {Module1.release (m_marshaller, (IRefCounted*)m_native); GC.KeepAlive(this);}
    public int MaxTriangles 
        { 
        // The property is write-only: the limit is pushed into the native enumerator and cannot be
        // read back through this wrapper.
        set {Module1.setMaxTriangles (m_native, value); GC.KeepAlive(this);}
        }
    public virtual IEnumerator<PolyfaceHeader> GetEnumerator()
        {
        // Every enumeration gets its own cursor, but all cursors share the native enumerator and
        // its settings.
        return new Enumerator (m_native, m_marshaller);
        }
    IEnumerator IEnumerable.GetEnumerator ()
        {
        return GetEnumerator ();
        }
    private partial class Enumerator : IEnumerator<PolyfaceHeader>
        {
        DTMMeshEnumeratorImpl* m_impl;
        ReleaseMarshaller* m_marshaller;
        Bentley.TerrainModel.DTMMeshEnumerator* m_native;
        object IEnumerator.Current { get { return Current;} }
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
            if (disposing)
                DisposeNative();
            else
                FinalizeNative();
            }
        public void Dispose ()
            {
            Dispose (true);
            GC.SuppressFinalize(this);
            }
        }
    [HandleProcessCorruptedStateExceptions]
    protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        if (disposing)
            DisposeNative();
        else
            FinalizeNative();
        }
    public void Dispose ()
        {
        Dispose (true);
        // After an explicit dispose, the finalizer-side FinalizeNative path is not run.
        GC.SuppressFinalize(this);
        }
    }
}
