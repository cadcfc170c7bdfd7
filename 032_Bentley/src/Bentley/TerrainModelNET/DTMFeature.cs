/*
 * Wraps native terrain-model objects (features, draped lines, TIN editors and meshes) in managed
 * classes that hold raw native pointers and read them through functions brought in by the static
 * import of Module1. Each getter that passes a pointer to a native call ends with
 * GC.KeepAlive(this), so the wrapper stays reachable until that call returns. Every class has the
 * same Dispose shape: Dispose() runs Dispose(true) and then suppresses finalization. Where a class
 * has unmanaged_cleanup, the true path reaches it through managed_cleanup and the false path calls
 * it directly. Mesh builds a deduplicated edge table from its faces the first time edges are asked
 * for, then keeps it.
 */
using static global::Module1;
using Bentley.Exceptions;
using Bentley.GeometryNET;
using Bentley.TerrainModel;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace Bentley.TerrainModelNET
{
    public abstract partial class DTMFeature: IDisposable
    {
        /// <summary>
        /// Native feature handle that every property getter below reads; ExternalHandle exposes it
        /// unchanged.
        /// </summary>
        protected unsafe BcDTMFeature* m_dtmFeature;

        /// <summary>
        /// Hidden from editor completion; it gives out the raw pointer with no null check, and
        /// nothing ties its lifetime to the caller's use, so the caller must keep this wrapper
        /// alive while using it.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public unsafe BcDTMFeature* ExternalHandle => m_dtmFeature;

        public abstract DPoint3d[] GetElementPoints(int element);

        public virtual unsafe DTMFeatureId Id
        {
            get
            {
                // The native getter returns a pointer that is dereferenced without a null check,
                // and the value is handed to the DTMFeatureId constructor.
                DTMFeatureId id = new DTMFeatureId(*utorMdlBcdtmFeatureGetId(m_dtmFeature));
                // Without this, the wrapper could become unreachable during the native call and be
                // finalized while m_dtmFeature is still in use.
                GC.KeepAlive(this);
                return id;
            }
        }

        public virtual unsafe long UserTag
        {
            get
            {
                long userTag = utorMdlBcdtmFeatureGetUserTag(m_dtmFeature);
                GC.KeepAlive(this);
                return userTag;
            }
        }

        public virtual unsafe DTMFeatureType FeatureType
        {
            get
            {
                // The native integer is cast with no range check, so a value with no matching
                // member passes through as an undefined DTMFeatureType.
                DTMFeatureType dTMFeatureType = (DTMFeatureType)utorMdlBcdtmFeatureGetType(m_dtmFeature);
                GC.KeepAlive(this);
                return dTMFeatureType;
            }
        }

        /// <summary>
        /// Defaults to a single element; derived classes can override it to report more for
        /// GetElementPoints.
        /// </summary>
        public virtual int ElementsCount => 1;

        /// <summary>
        /// With disposing true, only the managed path runs, and it also releases the native feature.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // managed_cleanup itself calls unmanaged_cleanup, so the return stops a second call;
            // the false path reaches unmanaged_cleanup directly.
            if (disposing)
            {
                managed_cleanup();
                return;
            }
            unmanaged_cleanup();
        }

        public void Dispose()
        {
            Dispose(true);
            // Runs after cleanup so that a later finalizer pass does not clean up again.
            GC.SuppressFinalize(this);
        }

        private void managed_cleanup()
        {
            unmanaged_cleanup();
        }
    }
    public class DTMTinEditor: IDisposable
    {
        private DPoint3d[] m_featurePoints;

        /// <summary>
        /// Dispose in this class runs an empty managed_cleanup, so this pointer is not released
        /// here.
        /// </summary>
        private unsafe BcDTM* m_nativeDtm;

        /// <summary>
        /// Returns the array itself, so changing its elements changes what later callers see.
        /// </summary>
        public DPoint3d[] SelectedFeaturePoints => m_featurePoints;

        /// <summary>
        /// Stored without a check; a null pointer only surfaces when the BcDTM property is read.
        /// </summary>
        internal unsafe DTMTinEditor(BcDTM* nativeDtm)
        {
            m_nativeDtm = nativeDtm;
        }

        private unsafe BcDTM* BcDTM
        {
            get
            {
                BcDTM* nativeDtm = m_nativeDtm;
                if (nativeDtm == null)
                {
                    // The exception actually thrown is whatever ThrowingPolicy.Apply returns for
                    // this ArgumentNullException.
                    throw ThrowingPolicy.Apply(new ArgumentNullException("m_nativeDtm"));
                }
                return nativeDtm;
            }
        }

        /// <summary>
        /// No unmanaged path exists here; with disposing false nothing happens.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                managed_cleanup();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void managed_cleanup()
        {
        }
    }
    public partial class DTMDrapedLinearElement: IEnumerable<DTMDrapedLinearElementPoint>, IEnumerable, IDisposable
    {
        private unsafe BcDTMDrapedLine* m_dtmDrapedLine;

        [EditorBrowsable(EditorBrowsableState.Never)]
        public unsafe BcDTMDrapedLine* ExternalHandle => m_dtmDrapedLine;

        public virtual unsafe IEnumerator<DTMDrapedLinearElementPoint> GetEnumerator()
        {
            // Each call builds a new enumerator over the same native pointer, so enumerations are
            // independent; the enumerator holds the raw pointer, not this wrapper.
            return new DTMDrapedLinearElementPointEnumerator(m_dtmDrapedLine);
        }

        internal virtual IEnumerator GetEnumeratorInternal()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// The non-generic path goes through GetEnumeratorInternal to the generic GetEnumerator, so
        /// an override of either is honored.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumeratorInternal();
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                managed_cleanup();
                return;
            }
            unmanaged_cleanup();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void managed_cleanup()
        {
            unmanaged_cleanup();
        }
    }
    public partial class DTMDrapedLinearElementPointEnumerator: IEnumerator<DTMDrapedLinearElementPoint>, IEnumerator, IDisposable
    {
        private unsafe BcDTMDrapedLine* m_dtmDrapedLine;
        /// <summary>
        /// Position of the current point; Reset sets it to -1, before the first point.
        /// </summary>
        private int m_index;

        object IEnumerator.Current => Current;

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                managed_cleanup();
                return;
            }
            unmanaged_cleanup();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual unsafe bool MoveNext()
        {
            // The count is read again on every call. With 3 points, starting at -1, calls move to
            // 0, 1 and 2 and return true; at 2 the test 2 < 2 fails, the index stays at 2 and
            // false is returned. With 0 points, -1 < -1 fails at once.
            int pointCount = utorMdlBcdtmDrapedLineGetNumPoints(m_dtmDrapedLine);
            int currentIndex = m_index;
            if (currentIndex < pointCount - 1)
            {
                m_index = currentIndex + 1;
                GC.KeepAlive(this);
                return true;
            }
            GC.KeepAlive(this);
            return false;
        }

        public virtual void Reset()
        {
            // Set to -1 so the next MoveNext lands on index 0.
            m_index = -1;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void managed_cleanup()
        {
            unmanaged_cleanup();
        }
    }
    /// <summary>
    /// Represents a single face of a TIN Mesh object.
    /// </summary>
    public class MeshFace: IDisposable
    {
        /// <summary>
        /// Mesh point indices for this face, stored one-based as the Mesh reports them.
        /// </summary>
        private int[] m_indices;

        private Mesh m_mesh;

        internal MeshFace(Mesh mesh, int[] indices)
        {
            m_mesh = mesh;
            m_indices = indices;
        }

        /// <summary>
        /// Returns the coordinates of the Mesh point at the specified index.
        /// </summary>
        public DPoint3d GetCoordinates(int index)
        {
            // index selects a corner of this face; the stored mesh index starts at 1 (BuildEdges
            // sizes its table PointCount + 1), so 1 is subtracted before calling Mesh.GetPoint.
            return m_mesh.GetPoint(m_indices[index] - 1);
        }

        public int GetMeshPointIndex(int index)
        {
            // Returns the stored one-based index unchanged.
            return m_indices[index];
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                managed_cleanup();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void managed_cleanup()
        {
        }
    }
    /// <summary>
    /// Represents a TIN Mesh object.
    /// </summary>
    public partial class Mesh: IDisposable
    {
        private unsafe BcDTMMesh* m_mesh;

        /// <summary>
        /// Number of distinct edges, set when BuildEdges runs.
        /// </summary>
        private int m_edgeCount = 0;

        /// <summary>
        /// Null until the first BuildEdges; a non-null value marks the edge table as built.
        /// </summary>
        private MeshEdge[] m_edges;

        /// <summary>
        /// Retrieves the Mesh's point count.
        /// </summary>
        public unsafe int PointCount
        {
            get
            {
                BcDTMMesh* mesh = m_mesh;
                // A null handle is reported as a disposed mesh.
                if (mesh == null)
                {
                    throw new Exception("Mesh was disposed");
                }
                int pointCount = utorMdlBcdtmMeshGetPointCount(mesh);
                GC.KeepAlive(this);
                return pointCount;
            }
        }

        /// <summary>
        /// Retrieves the Mesh's face count.
        /// </summary>
        public unsafe int FaceCount
        {
            get
            {
                BcDTMMesh* mesh = m_mesh;
                if (mesh == null)
                {
                    throw new Exception("Mesh was disposed");
                }
                int faceCount = utorMdlBcdtmMeshGetFaceCount(mesh);
                GC.KeepAlive(this);
                return faceCount;
            }
        }

        public int EdgeCount
        {
            get
            {
                // Builds the edge table on first access, so m_edgeCount is set before it is
                // returned.
                BuildEdges();
                return m_edgeCount;
            }
        }

        private void BuildEdges()
        {
            // Once built, the table is never rebuilt.
            if (m_edges != null)
            {
                return;
            }
            // One bucket per lower endpoint, indexed by one-based point index; slot 0 stays null
            // when indices start at 1.
            ArrayList[] edgeEndsByPoint = new ArrayList[PointCount + 1];
            m_edgeCount = 0;
            for (int i = 0; i < FaceCount; i++)
            {
                // Each face is treated as a triangle: its sides are walked as (a,b), (b,c), (c,a),
                // with meshPointIndex as the start of the current side.
                int meshPointIndex = GetFace(i).GetMeshPointIndex(0);
                for (int j = 0; j < 3; j++)
                {
                    int sideEndIndex;
                    if (j < 2)
                    {
                        sideEndIndex = GetFace(i).GetMeshPointIndex(j + 1);
                    }
                    else
                    {
                        sideEndIndex = GetFace(i).GetMeshPointIndex(0);
                    }
                    // Each side is filed under its smaller index, so a side shared by two faces is
                    // counted once. Faces (1,2,3) and (3,2,4): side 3-2 of the second face is
                    // filed under 2 with end 3, which is already there, so the total is 5 edges,
                    // not 6.
                    if (meshPointIndex < sideEndIndex)
                    {
                        if (edgeEndsByPoint[meshPointIndex] == null)
                        {
                            edgeEndsByPoint[meshPointIndex] = new ArrayList();
                            edgeEndsByPoint[meshPointIndex].Add(sideEndIndex);
                            m_edgeCount++;
                        }
                        else if (!edgeEndsByPoint[meshPointIndex].Contains(sideEndIndex))
                        {
                            edgeEndsByPoint[meshPointIndex].Add(sideEndIndex);
                            m_edgeCount++;
                        }
                    }
                    else if (edgeEndsByPoint[sideEndIndex] == null)
                    {
                        edgeEndsByPoint[sideEndIndex] = new ArrayList();
                        edgeEndsByPoint[sideEndIndex].Add(meshPointIndex);
                        m_edgeCount++;
                    }
                    else if (!edgeEndsByPoint[sideEndIndex].Contains(meshPointIndex))
                    {
                        edgeEndsByPoint[sideEndIndex].Add(meshPointIndex);
                        m_edgeCount++;
                    }
                    // The end of this side becomes the start of the next one.
                    meshPointIndex = sideEndIndex;
                }
            }
            // Second pass: edges come out ordered by lower endpoint, then in the order their ends
            // were added.
            m_edges = new MeshEdge[m_edgeCount];
            int edgeIndex = 0;
            for (int i = 0; i < edgeEndsByPoint.Length; i++)
            {
                ArrayList arrayList = edgeEndsByPoint[i];
                if (arrayList != null)
                {
                    for (int j = 0; j < arrayList.Count; j++)
                    {
                        // Vertex1 is always the lower index and Vertex2 the higher, both
                        // one-based.
                        m_edges[edgeIndex] = new MeshEdge(i, (int)edgeEndsByPoint[i][j]);
                        edgeIndex++;
                    }
                }
            }
        }

        /// <summary>
        /// index must lie in 0 to EdgeCount - 1; out-of-range values fail on the array access.
        /// </summary>
        public DPoint3d[] GetEdge(int index)
        {
            BuildEdges();
            DPoint3d[] edgePoints = new DPoint3d[2];
            // Vertex indices are one-based, so 1 is subtracted as in MeshFace.GetCoordinates.
            edgePoints[0] = this.GetPoint(m_edges[index].Vertex1 - 1);
            edgePoints[1] = this.GetPoint(m_edges[index].Vertex2 - 1);
            return edgePoints;
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                managed_cleanup();
                return;
            }
            unmanaged_cleanup();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void managed_cleanup()
        {
            unmanaged_cleanup();
            // Dispose() suppresses finalization as well; the repeated call has no further effect.
            GC.SuppressFinalize(this);
        }
    }

}
