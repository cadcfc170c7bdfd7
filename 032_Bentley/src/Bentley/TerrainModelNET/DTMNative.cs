namespace Bentley.TerrainModelNET
{
    using System;
    using System.Collections.Generic;
    using Bentley.Exceptions;
    using Bentley.GeometryNET;
    using Bentley.TerrainModel;

    public partial class DTM
    {
        /// <summary> Creates an empty DTM. </summary>
        public unsafe DTM()
            : this(Module1.createDtm(0, 0))
        {
        }

        /// <summary> Creates an empty DTM with the given memory allocation parameters. </summary>
        public unsafe DTM(int initialPointSize, int incrementalPointSize)
            : this(Module1.createDtm(initialPointSize, incrementalPointSize))
        {
        }

        /// <summary>
        /// Wraps a native DTM, taking a reference on it that Dispose gives back; several wrappers may share
        /// one native DTM (CloneNotDeep, FromHandle).
        /// </summary>
        internal unsafe DTM(BcDTM* nativeDtm)
        {
            if (null == nativeDtm)
                throw ThrowingPolicy.Apply(new ArgumentNullException("nativeDtm"));
            m_nativeDtm = nativeDtm;
            m_marshaller = Module1.getReleaseMarshaller();
            Module1.addRef((IRefCounted*)nativeDtm);
            m_autoUpdateMemoryPressure = true;
            CheckMemoryPressure();
        }

        ~DTM()
        {
            Dispose(false);
        }

        /// <summary>
        /// Gives back this wrapper's reference on the native DTM (once) and the memory pressure it added.
        /// </summary>
        private unsafe void InternalDispose(bool disposing)
        {
            if (m_disposed)
                return;
            m_disposed = true;
            if (m_memoryUsed > 0)
                GC.RemoveMemoryPressure((long)m_memoryUsed);
            m_memoryUsed = 0;
            if (null != m_nativeDtm)
            {
                Module1.release(m_marshaller, (IRefCounted*)m_nativeDtm);
                m_nativeDtm = null;
            }
        }

        /// <summary>
        /// Tells the garbage collector how much native memory the DTM holds now, when the automatic update
        /// is on.
        /// </summary>
        private unsafe void CheckMemoryPressure()
        {
            if (!m_autoUpdateMemoryPressure || null == m_nativeDtm)
                return;
            ulong used = Module1.getMemoryUsed(m_nativeDtm);
            if (used > m_memoryUsed)
                GC.AddMemoryPressure((long)(used - m_memoryUsed));
            else if (used < m_memoryUsed)
                GC.RemoveMemoryPressure((long)(m_memoryUsed - used));
            m_memoryUsed = used;
            GC.KeepAlive(this);
        }

        /// <summary> Calculates the pond that water reaching the given point fills. </summary>
        public unsafe PondCalculation CalculatePond(double X, double Y, double falseLowDepth)
        {
            CheckIsTriangulated();
            bool calculated;
            double elevation, depth, area, volume;
            var features = new List<DTMDynamicFeatureInfo>();
            DTMException.CheckForErrorStatus((int)Module1.calculatePond(Handle, X, Y, falseLowDepth, &calculated, &elevation, &depth, &area, &volume,
                (info, arg) => { features.Add(info); return true; }, null));
            GC.KeepAlive(this);
            return new PondCalculation
            {
                Calculated = calculated,
                Elevation = elevation,
                Depth = depth,
                Area = area,
                Volume = volume,
                PondFeatures = calculated ? features.ToArray() : null,
            };
        }

        private unsafe void BrowseDynamicFeatures(DTMBrowsingCriteria criteria, DTMDynamicFeatureType featureType, DynamicFeaturesBrowsingDelegate hdlP, object oArg)
        {
            DPoint3d[] fence = criteria.FencePoints ?? new DPoint3d[0];
            fixed (DPoint3d* fencePoints = fence)
            {
                DTMException.CheckForErrorStatus((int)Module1.browseDynamicFeatures(Handle, fencePoints, fence.Length, criteria.MaxFeatures, featureType, hdlP, oArg));
            }
            GC.KeepAlive(this);
        }

        /// <summary> Traces the path of maximum ascent from a point, handing it to the delegate. </summary>
        public unsafe void TraceMaximumAscent(double minDepth, DPoint3d startPoint, DynamicFeaturesBrowsingDelegate hdlP, object oArg)
        {
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));
            CheckIsTriangulated();
            DTMException.CheckForErrorStatus((int)Module1.traceMaximumAscent(Handle, minDepth, startPoint, hdlP, oArg));
            GC.KeepAlive(this);
        }

        /// <summary> Traces the path of maximum descent from a point, handing it to the delegate. </summary>
        public unsafe void TraceMaximumDescent(double minDepth, DPoint3d startPoint, DynamicFeaturesBrowsingDelegate hdlP, object oArg)
        {
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));
            CheckIsTriangulated();
            DTMException.CheckForErrorStatus((int)Module1.traceMaximumDescent(Handle, minDepth, startPoint, hdlP, oArg));
            GC.KeepAlive(this);
        }

        /// <summary> Drapes a point on the triangulated surface. </summary>
        public unsafe DTMDrapedPoint DrapePoint(DPoint3d point)
        {
            CheckIsTriangulated();
            DPoint3d draped;
            int code;
            DTMException.CheckForErrorStatus((int)Module1.drapePoint(Handle, point, &draped, &code));
            GC.KeepAlive(this);
            return new DTMDrapedPoint(draped, (DTMDrapedPointCode)code);
        }

        /// <summary> Drapes a line string on the triangulated surface. </summary>
        public unsafe DTMDrapedLinearElement DrapeLinearPoints(IEnumerable<DPoint3d> points)
        {
            if (points == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("points"));
            CheckIsTriangulated();
            DPoint3d[] pointArray = new List<DPoint3d>(points).ToArray();
            BcDTMDrapedLine* drapedLine;
            fixed (DPoint3d* pts = pointArray)
            {
                drapedLine = Module1.drapeLinearPoints(Handle, pts, pointArray.Length);
            }
            GC.KeepAlive(this);
            if (null == drapedLine)
                throw ThrowingPolicy.Apply(new DTMException(1));
            return new DTMDrapedLinearElement(drapedLine);
        }

        /// <summary> Finds where the view ray through the test point meets the surface. </summary>
        public unsafe bool GetProjectedPointOnDTM(out DPoint3d pointOnDTM, ref DMap4d viewMap, DPoint3d testPoint)
        {
            DPoint3d result;
            bool found;
            fixed (DMap4d* map = &viewMap)
            {
                found = Module1.getProjectedPointOnDtm(Handle, &result, map, testPoint);
            }
            pointOnDTM = result;
            GC.KeepAlive(this);
            return found;
        }

        /// <summary> Transforms every coordinate of this DTM. </summary>
        public unsafe void Transform(DTransform3d transform)
        {
            DTMException.CheckForErrorStatus((int)Module1.transformDtm(Handle, &transform));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        /// <summary> Copies this DTM with its internal data. </summary>
        public virtual unsafe DTM Clone()
        {
            DTM clone = new DTM(Module1.cloneDtm(Handle));
            GC.KeepAlive(this);
            return clone;
        }

        private static unsafe DTM CreateFromFile(string fileName, int kind)
        {
            if (fileName == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("fileName"));
            BcDTM* native;
            fixed (char* name = fileName)
            {
                native = kind == 0 ? Module1.createDtmFromGeopakTinFile(name) : kind == 1 ? Module1.createDtmFromGeopakDatFile(name) : Module1.createDtmFromXyzFile(name);
            }
            if (null == native)
                throw ThrowingPolicy.Apply(new DTMException(1));
            return new DTM(native);
        }

        /// <summary> Reads a DTM from a Geopak TIN file. </summary>
        public static DTM CreateFromGeopakTinFile(string fileName)
        {
            return CreateFromFile(fileName, 0);
        }

        /// <summary> Reads a DTM from a Geopak DAT file. </summary>
        public static DTM CreateFromGeopakDatFile(string fileName)
        {
            return CreateFromFile(fileName, 1);
        }

        /// <summary> Reads a DTM from a text file of X Y Z points. </summary>
        public static DTM CreateFromXyzFile(string fileName)
        {
            return CreateFromFile(fileName, 2);
        }

        /// <summary> Writes this DTM to a Geopak TIN file. </summary>
        public unsafe void SaveAsGeopakTinFile(string fileName)
        {
            if (fileName == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("fileName"));
            fixed (char* name = fileName)
            {
                DTMException.CheckForErrorStatus((int)Module1.saveAsGeopakTinFile(Handle, name));
            }
            GC.KeepAlive(this);
        }
    }

    public abstract partial class DTMFeature
    {
        ~DTMFeature()
        {
            Dispose(false);
        }

        private unsafe void unmanaged_cleanup()
        {
            if (null != m_dtmFeature)
            {
                Module1.deleteFeature(m_dtmFeature);
                m_dtmFeature = null;
            }
        }
    }

    public partial class DTMDrapedLinearElement
    {
        internal unsafe DTMDrapedLinearElement(BcDTMDrapedLine* drapedLine)
        {
            m_dtmDrapedLine = drapedLine;
        }

        ~DTMDrapedLinearElement()
        {
            Dispose(false);
        }

        private unsafe void unmanaged_cleanup()
        {
            if (null != m_dtmDrapedLine)
            {
                Module1.deleteDrapedLine(m_dtmDrapedLine);
                m_dtmDrapedLine = null;
            }
        }
    }

    public partial class Mesh
    {
        internal unsafe Mesh(BcDTMMesh* mesh)
        {
            m_mesh = mesh;
        }

        ~Mesh()
        {
            Dispose(false);
        }

        /// <summary> The point at a 0-based index. </summary>
        public unsafe DPoint3d GetPoint(int index)
        {
            if (null == m_mesh)
                throw new Exception("Mesh was disposed");
            DPoint3d point;
            DTMException.CheckForErrorStatus(Module1.utorMdlBcdtmMeshGetPoint(m_mesh, index, &point));
            GC.KeepAlive(this);
            return point;
        }

        /// <summary> The triangle at a 0-based index, by its three 1-based mesh point indices. </summary>
        public unsafe MeshFace GetFace(int index)
        {
            if (null == m_mesh)
                throw new Exception("Mesh was disposed");
            int[] indices = new int[3];
            fixed (int* p = indices)
            {
                DTMException.CheckForErrorStatus(Module1.utorMdlBcdtmMeshGetFace(m_mesh, index, p));
            }
            GC.KeepAlive(this);
            return new MeshFace(this, indices);
        }

        private unsafe void unmanaged_cleanup()
        {
            if (null != m_mesh)
            {
                Module1.deleteMesh(m_mesh);
                m_mesh = null;
            }
        }
    }

    public partial class WaterAnalysisResultItem
    {
        ~WaterAnalysisResultItem()
        {
            Dispose(false);
        }

        private unsafe void ReleaseNative()
        {
            if (null != m_native)
            {
                NativeMethods.ReleaseWaterAnalysisResultItem(m_native);
                m_native = null;
            }
        }
    }

    public partial class WaterAnalysis
    {
        /// <summary> A water analysis of the triangulated DTM. </summary>
        public unsafe WaterAnalysis(DTM dtm)
        {
            if (dtm == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("dtm"));
            dtm.CheckIsTriangulated();
            m_dtm = dtm;
            m_analysis = NativeMethods.CreateWaterAnalysis(dtm.Handle);
            GC.KeepAlive(dtm);
        }

        ~WaterAnalysis()
        {
            Dispose(false);
        }

        private unsafe void ReleaseNative()
        {
            if (null != m_analysis)
            {
                NativeMethods.ReleaseWaterAnalysis(m_analysis);
                m_analysis = null;
            }
        }
    }

    public partial class DTMEditor
    {
        /// <summary> An editor of the DTM. </summary>
        public unsafe DTMEditor(DTM dtm)
        {
            if (dtm == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("dtm"));
            m_editor = NativeMethods.CreateEditor(dtm.Handle);
            GC.KeepAlive(dtm);
        }

        ~DTMEditor()
        {
            Dispose(false);
        }

        private unsafe void ReleaseNative()
        {
            if (null != m_editor)
            {
                NativeMethods.ReleaseEditor(m_editor);
                m_editor = null;
            }
        }

        /// <summary> Selects the triangles the line crosses (up to the first feature when asked). </summary>
        public unsafe bool SelectTrianglesByLine(DPoint3d[] pts, bool stopAtFeatures)
        {
            if (pts == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("pts"));
            bool result;
            fixed (DPoint3d* p = pts)
            {
                result = NativeMethods.SelectTrianglesByLine(m_editor, p, pts.Length, stopAtFeatures);
            }
            GC.KeepAlive(this);
            return result;
        }

        /// <summary> Adds a vertex at the point (its elevation used when asked). </summary>
        public unsafe bool AddVertex(DPoint3d pt, bool useZ)
        {
            bool result = NativeMethods.AddVertex(m_editor, pt, useZ);
            GC.KeepAlive(this);
            return result;
        }

        /// <summary> Moves the selected vertex to the point (its elevation used when asked). </summary>
        public unsafe bool MoveVertex(DPoint3d pt, bool useZ)
        {
            bool result = NativeMethods.MoveVertex(m_editor, pt, useZ);
            GC.KeepAlive(this);
            return result;
        }
    }
}
