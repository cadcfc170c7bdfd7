/*
 * Wraps a native terrain feature enumerator so managed code can set its filters and walk feature
 * records with foreach. The outer object holds a native enumerator pointer and a release
 * marshaller. The filter and option setters forward straight to that native object. Each
 * GetEnumerator call builds a nested Enumerator holding the same two pointers. Both classes follow
 * the dispose pattern: an explicit Dispose takes the DisposeNative path and suppresses
 * finalization, while the finalizer path releases the native reference through the marshaller.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Collections;

#pragma warning disable CS1591

namespace Bentley.TerrainModelNET
{
unsafe public partial class DTMFeatureEnumerator: IEnumerable<DTMFeatureInfo>, IDisposable
    {
    DTM m_dtm;
    ReleaseMarshaller* m_marshaller;
    Bentley.TerrainModel.DTMFeatureEnumerator* m_native;
    /// <summary>
    /// Cleanup on the finalizer side hands the native pointer to the marshaller for release.
    /// GC.KeepAlive(this), here and in the other members, keeps the wrapper reachable until the
    /// native call returns, so a finalizer cannot free the pointer during the call.
    /// </summary>
    void FinalizeNative() {Module1.release (m_marshaller, (IRefCounted*)m_native); GC.KeepAlive(this);}
    public bool Sort {
        [return: MarshalAs(UnmanagedType.U1)]
        get {var r = Module1.getSort (m_native); GC.KeepAlive(this); return r;} 
        [param: MarshalAs(UnmanagedType.U1)]
        set {Module1.setSort (m_native, value); GC.KeepAlive(this);}
        }
    public bool ReadSourceFeatures {
        [return: MarshalAs(UnmanagedType.U1)]
        get {var r = Module1.getReadSourceFeatures (m_native); GC.KeepAlive(this); return r;} 
        [param: MarshalAs(UnmanagedType.U1)]
        set {Module1.setReadSourceFeatures (m_native, value); GC.KeepAlive(this);}
        }
    public DTMUserTagRange UserTagRange 
        {
        set {Module1.setUserTagRange (m_native, value.Low, value.High); GC.KeepAlive(this);}
        }
    public void IncludeAllFeatures() {Module1.includeAllFeatures (m_native); GC.KeepAlive(this);}
    public void ExcludeAllFeatures() {Module1.excludeAllFeatures (m_native); GC.KeepAlive(this);}
    /// <summary>
    /// The managed enum is cast by value to the global native enum of the same name, so the two
    /// enums must keep matching numeric values.
    /// </summary>
    public void IncludeFeature(DTMFeatureType type) {Module1.includeFeature (m_native, (global::DTMFeatureType)type); GC.KeepAlive(this);}
    public void ExcludeFeature(DTMFeatureType type) {Module1.excludeFeature (m_native, (global::DTMFeatureType)type); GC.KeepAlive(this);}
    public virtual IEnumerator<DTMFeatureInfo> GetEnumerator()
        {
        // Each call returns a new cursor, but every cursor shares m_native and m_marshaller with
        // this object.
        return new Enumerator (m_native, m_marshaller);
        }
    IEnumerator IEnumerable.GetEnumerator ()
        {
        return GetEnumerator ();
        }
    private partial class Enumerator : IEnumerator<DTMFeatureInfo>
        {
        DTMFeatureEnumeratorImpl* m_impl;
        ReleaseMarshaller* m_marshaller;
        Bentley.TerrainModel.DTMFeatureEnumerator* m_native;
        /// <summary>
        /// Deletes the cursor state (size 32) and sets m_impl to null, so a repeat call skips the
        /// delete, then releases the native enumerator reference.
        /// </summary>
        void FinalizeNative() {if (m_impl != null) {Module1.delete (m_impl, 32); m_impl = null;} Module1.release (m_marshaller, (IRefCounted*)m_native); GC.KeepAlive(this);}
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
