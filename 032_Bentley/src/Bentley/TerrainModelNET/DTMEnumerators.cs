/*
 * Wraps native terrain enumerators for .NET. DTMFeatureEnumerator and DTMMeshEnumerator each
 * create a native enumerator from the DTM's handle and keep both the DTM and a release marshaller.
 * Their nested Enumerator classes take their own reference on that native enumerator, create a
 * per-walk implementation, and step through it with MoveNext. Each native result becomes a managed
 * DTMFeatureInfoDirect or PolyfaceHeader, until the native side returns null. Finalizers go
 * through Dispose(false), and the draped-line point enumerator reads points by index from a native
 * draped line.
 */
using System;
using System.Collections.Generic;
using Bentley.GeometryNET;

#pragma warning disable CS1591

namespace Bentley.TerrainModelNET
{
unsafe public partial class DTMFeatureEnumerator
    {
    // An enumerator over the features of the DTM (all feature types included, unsorted).
    public DTMFeatureEnumerator(DTM dtm)
        {
        // The null check comes before dtm.Handle is read, so a null DTM gives
        // ArgumentNullException rather than a null dereference.
        if (dtm == null)
            throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("dtm"));
        m_dtm = dtm;
        m_native = Module1.createFeatureEnumerator(dtm.Handle);
        m_marshaller = Module1.getReleaseMarshaller();
        // Keeps the DTM reachable until the native calls above return, so it cannot be collected
        // while its handle is in use.
        GC.KeepAlive(dtm);
        }
    ~DTMFeatureEnumerator()
        {
        Dispose(false);
        }
    void DisposeNative() {FinalizeNative(); m_native = null;}
    private partial class Enumerator
        {
        DTMFeatureInfo m_current;
        internal Enumerator(Bentley.TerrainModel.DTMFeatureEnumerator* native, ReleaseMarshaller* marshaller)
            {
            m_native = native;
            m_marshaller = marshaller;
            // Takes a reference on the native enumerator, so this walk does not depend on how long
            // the owning enumerator object lives.
            Module1.addRef((IRefCounted*)native);
            m_impl = Module1.createFeatureEnumeratorImpl(native);
            }
        ~Enumerator()
            {
            Dispose(false);
            }
        void DisposeNative() {FinalizeNative();}
        public DTMFeatureInfo Current { get { return m_current; } }
        public bool MoveNext()
            {
            Bentley.TerrainModel.DTMFeatureInfo* info = Module1.moveNextFeature(m_impl);
            GC.KeepAlive(this);
            // A null info marks the end, so Current becomes null and MoveNext returns false; on a
            // DTM with no features, the first call already returns false.
            m_current = null == info ? null : new DTMFeatureInfoDirect(info);
            return null != m_current;
            }
        public void Reset()
            {
            // Rewinds the native walk and clears Current, so Current stays null until the next
            // MoveNext.
            Module1.resetFeatureEnumeratorImpl(m_impl);
            m_current = null;
            GC.KeepAlive(this);
            }
        }
    }

unsafe public partial class DTMMeshEnumerator
    {
    // An enumerator over the triangulation of the DTM, as meshes of at most MaxTriangles triangles.
    public DTMMeshEnumerator(DTM dtm)
        {
        if (dtm == null)
            throw Bentley.Exceptions.ThrowingPolicy.Apply(new ArgumentNullException("dtm"));
        m_dtm = dtm;
        m_native = Module1.createMeshEnumerator(dtm.Handle);
        m_marshaller = Module1.getReleaseMarshaller();
        GC.KeepAlive(dtm);
        }
    ~DTMMeshEnumerator()
        {
        Dispose(false);
        }
    void DisposeNative() {FinalizeNative(); m_native = null;}
    private partial class Enumerator
        {
        PolyfaceHeader m_current;
        internal Enumerator(Bentley.TerrainModel.DTMMeshEnumerator* native, ReleaseMarshaller* marshaller)
            {
            m_native = native;
            m_marshaller = marshaller;
            Module1.addRef((IRefCounted*)native);
            m_impl = Module1.createMeshEnumeratorImpl(native);
            }
        ~Enumerator()
            {
            Dispose(false);
            }
        void DisposeNative() {FinalizeNative();}
        /// <summary>
        /// Deletes the walk's implementation and nulls it so a later call skips that delete, then
        /// releases, through the marshaller, the reference taken in the constructor.
        /// </summary>
        void FinalizeNative() {if (m_impl != null) {Module1.delete (m_impl, 32); m_impl = null;} Module1.release (m_marshaller, (IRefCounted*)m_native); GC.KeepAlive(this);}
        public PolyfaceHeader Current { get { return m_current; } }
        public bool MoveNext()
            {
            IntPtr mesh = Module1.moveNextMesh(m_impl);
            GC.KeepAlive(this);
            // A zero pointer ends the walk; otherwise the native mesh is turned into a managed
            // PolyfaceHeader.
            m_current = IntPtr.Zero == mesh ? null : PolyfaceHeader.CreateFromNative(mesh);
            return null != m_current;
            }
        public void Reset()
            {
            Module1.resetMeshEnumeratorImpl(m_impl);
            m_current = null;
            GC.KeepAlive(this);
            }
        }
    }

internal unsafe partial class DTMFeatureInfoDirect
    {
    internal DTMFeatureInfoDirect(Bentley.TerrainModel.DTMFeatureInfo* impl)
        {
        m_impl = impl;
        }
    ~DTMFeatureInfoDirect()
        {
        Dispose(false);
        }
    }

public partial class DTMDrapedLinearElementPointEnumerator
    {
    internal unsafe DTMDrapedLinearElementPointEnumerator(Bentley.TerrainModel.BcDTMDrapedLine* drapedLine)
        {
        m_dtmDrapedLine = drapedLine;
        // -1 places the enumerator before the first point.
        m_index = -1;
        }
    // The point at the current index: its coordinates, distance along and code, read from the native line.
    public virtual unsafe DTMDrapedLinearElementPoint Current
        {
        get
            {
            DPoint3d point;
            double distance;
            int code;
            // Passes m_index as it stands, and any nonzero status from the native read throws
            // DTMException.
            DTMException.CheckForErrorStatus(Module1.utorMdlBcdtmDrapedLineGetPoint(m_dtmDrapedLine, m_index, &point, &distance, &code));
            GC.KeepAlive(this);
            return new DTMDrapedLinearElementPoint(point, distance, (DTMDrapedLinearElementPointCode)code);
            }
        }
    private void unmanaged_cleanup()
        {
        }
    }
}
