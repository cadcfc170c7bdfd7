namespace Bentley.TerrainModelNET
{
    using System;
    using System.ComponentModel;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using Bentley.Exceptions;
    using Bentley.GeometryNET;
    using Bentley.TerrainModel;

    /// <summary>
    /// A class representing the Bentley DTM 
    /// 
    /// </summary>
    ///
    /// <seealso cref="T:System.IDisposable"/>
    public partial class DTM : IDisposable
    {
        /// <summary>
        /// Every member reaches this pointer through Handle, so a null value here makes those
        /// members throw ArgumentNullException instead of calling native code.
        /// </summary>
        unsafe private BcDTM* m_nativeDtm;
        unsafe private ReleaseMarshaller* m_marshaller;
        private bool m_disposed;
        private ulong m_memoryUsed;
        private bool m_autoUpdateMemoryPressure;

        /// <summary> Gets the unmanaged handle. </summary>
        ///
        /// <value> The handle. </value>
        internal unsafe virtual BcDTM* Handle { get { var result = m_nativeDtm; if (null == result) throw ThrowingPolicy.Apply(new ArgumentNullException("This doesn't support this method")); return result; } }

        /// <summary> Releases the resources </summary>
        private void ReleaseManagedResources()
        {
            // Full release, the same as Dispose(true).
            InternalDispose(true);
        }

        /// <summary> Releases the resources </summary>
        private void ReleaseUnmanagedResources()
        {
            // Native-only release, the same as Dispose(false).
            InternalDispose(false);
        }

        /// <summary>
        /// Checks that the DTM is triangulated and triangulates it if not.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public unsafe void CheckIsTriangulated()
        {
            if (DTMState.Tin != (Module1.adr(Handle)))
                Triangulate();
            // Keeps this instance reachable until the native calls have returned, so collection
            // cannot run cleanup on it while the raw pointer is still in use. The same call ends
            // the other methods for this reason.
            GC.KeepAlive(this);
        }

        /// <summary>
        /// The raw pointer is only as valid as this instance. A caller must keep the DTM alive and
        /// undisposed for as long as it uses the pointer.
        /// </summary>
        public unsafe IntPtr ExternalHandle
        {
            get
            {
                var result = new IntPtr(Handle);
                return result;
            }
        }

        /// <summary> Triangulates this DTM. </summary>
        ///
        /// <returns>  Returns a report containing statistic information on the triangulation process. </returns>
        public unsafe TriangulationReport Triangulate()
        {
            var report = new TriangulationReport();

            // Success is set before any work. A failed triangulation shows up as an exception from
            // CheckForErrorStatus, not as Success being false.
            report.Success = true;

            // Duplicate points and TIN errors are cleaned up before the triangulation call on the
            // next line.
            Module1.agf(Handle, DTMCleanupFlags.TinErrors | DTMCleanupFlags.DuplicatePoints);

            DTMException.CheckForErrorStatus((int)Module1.age(Handle));

            // Runs after each operation that can change how much native memory the model holds.
            CheckMemoryPressure();

            GC.KeepAlive(this);

            return report;
        }

        /// <summary> Checks the triangulation of this DTM. </summary>
        ///
        /// <returns>  true if the check succeeds. </returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool CheckTriangulation()
        {
            // Unlike most members, a failing status gives false here rather than an exception.
            bool result = Module1.agd(Handle) == DTMStatusInt.Success;
            GC.KeepAlive(this);
            return result;
        }

        /// <summary> Sets the triangulation parameters on this DTM. </summary>
        ///
        /// <param name="pointTol">   The point TOL. </param>
        /// <param name="lineTol">    The line TOL. </param>
        /// <param name="edgeOption"> The edge option. </param>
        /// <param name="maxSide">    The maximum length of a triangle side. </param>
        ///
        /// <returns>  true if it succeeds. </returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool SetTriangulationParameters(double pointTol, double lineTol, DTMEdgeOption edgeOption, double maxSide)
        {
            DTMException.CheckForErrorStatus((int)Module1.agh(Handle, pointTol, lineTol, (int)edgeOption, maxSide));
            GC.KeepAlive(this);

            // Always true. A failing status has already thrown on the line above.
            return true;
        }

        /// <summary> Gets the number of vertices in this DTM. </summary>
        ///
        /// <value> The vertices count. </value>
        public unsafe long VerticesCount
        {
            get
            {
                // This count goes through the IDTM pointer, while TrianglesCount passes the BcDTM
                // pointer directly.
                long result = Module1.afw((IDTM*)Handle);
                GC.KeepAlive(this);
                return result;
            }
        }

        /// <summary>
        /// Gets the number of triangles in the triangulation
        /// </summary>
        public unsafe int TrianglesCount
        {
            get
            {
                int result = Module1.afv(Handle);
                GC.KeepAlive(this);
                return result;
            }
        }

        /// <summary> Deletes a feature by its identifier. </summary>
        ///
        /// <param name="id"> The identifier of the feature to delete. </param>
        ///
        public unsafe void DeleteFeatureById(DTMFeatureId id)
        {
            DTMException.CheckForErrorStatus((int)Module1.adz(Handle, id.Id));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        /// <summary> Deletes the features with the given user tag. </summary>
        ///
        /// <param name="userTag"> The user tag value that belongs to the feature to delete. </param>
        ///
        public unsafe void DeleteFeaturesByUserTag(Int64 userTag)
        {
            DTMException.CheckForErrorStatus((int)Module1.adx(Handle, userTag));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        /// <summary> Removes the hull from this DTM. </summary>
        ///
        public unsafe void RemoveHull()
        {
            DTMException.CheckForErrorStatus((int)Module1.adt(Handle));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        /// <summary> Removes the hull lines that don't belong to a feature. </summary>
        ///
        public unsafe void RemoveNoneFeatureHullLines()
        {
            DTMException.CheckForErrorStatus((int)Module1.ads(Handle));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        /// <summary> Merges this DTM with another DTM instance. </summary>
        ///
        /// <param name="dtm"> the DTM instance to merge. </param>
        public unsafe void Merge(DTM dtm)
        {
            // The null check comes first, so a null argument never causes this model to be
            // triangulated.
            if (dtm == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("dtm"));

            // Only this model is brought to the TIN state. The incoming model is passed as it is,
            // and its Handle throws if its pointer is null.
            CheckIsTriangulated();

            DTMException.CheckForErrorStatus((int)Module1.afp(Handle, dtm.Handle));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        /// <summary> Merges the specified adjacent DTM with this DTM. </summary>
        ///
        /// <param name="dtm"> the DTM instance to merge with this DTM. </param>
        public unsafe void MergeAdjacent(DTM dtm)
        {
            if (dtm == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("dtm"));

            CheckIsTriangulated();

            DTMException.CheckForErrorStatus((int)Module1.afo(Handle, dtm.Handle));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        /// <summary> Adds specified value to all elevations contained in this DTM. </summary>
        ///
        /// <param name="elevation"> the value to add to contained elevations. </param>
        ///
        public unsafe void OffsetDeltaElevation(double elevation)
        {
            // No memory-pressure check follows, unlike the delete and merge operations.
            DTMException.CheckForErrorStatus((int)Module1.afb(Handle, elevation));
            GC.KeepAlive(this);
        }

        /// <summary> Calculates the pond. </summary>
        ///
        /// <param name="X"> The X coordinate. </param>
        /// <param name="Y"> The Y coordinate. </param>
        ///
        /// <returns> The calculated pond. </returns>
        public PondCalculation CalculatePond(double X, double Y)
        {
            return CalculatePond(X, Y, 0.0);
        }

        /// <summary> Appends a DTM at the end of this DTM. </summary>
        ///
        /// <param name="dtmToAppend"> the DTM to append. </param>
        public unsafe void Append(DTM dtmToAppend)
        {
            // Unlike Merge and MergeAdjacent, this neither checks the argument for null nor
            // triangulates this model first.
            DTMException.CheckForErrorStatus((int)Module1.aff(Handle, dtmToAppend.Handle));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }


        /// <summary> Clones this DTM without copying internal data and returns an instance of the clone. </summary>
        ///
        /// <returns>  The clone. </returns>
        public virtual unsafe DTM CloneNotDeep()
        {
            // The new wrapper is built from this instance's native pointer. The summary states
            // that no internal data is copied.
            return new DTM(Handle);
        }

        /// <summary> Browse triangles a of a trianglated DTM using specified browsing criteria. </summary>
        ///
        /// <exception cref="ArgumentNullException"> Thrown when one or more required arguments are null. </exception>
        ///
        /// <param name="criteria"> The criteria to use. </param>
        /// <param name="hdlP">     The dynamic features browsing delegate. </param>
        /// <param name="oArg">     Something to be passed to the delegate. </param>
        public void BrowseTriangles(TrianglesBrowsingCriteria criteria, DynamicFeaturesBrowsingDelegate hdlP, object oArg)
        {
            // Arguments are checked before CheckIsTriangulated, so invalid input never
            // triangulates the model as a side effect.
            if (criteria == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("criteria"));
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));

            CheckIsTriangulated();
            BrowseDynamicFeatures(criteria, DTMDynamicFeatureType.Triangle, hdlP, oArg);
        }

        /// <summary> Browse triangle edges of a trianglated DTM using specified browsing criteria. </summary>
        ///
        /// <exception cref="ArgumentNullException"> Thrown when one or more required arguments are null. </exception>
        ///
        /// <param name="criteria"> The criteria to use. </param>
        /// <param name="hdlP">     The dynamic features browsing delegate. </param>
        /// <param name="oArg">     Something to be passed to the delegate. </param>
        public void BrowseTriangleEdges(TriangleEdgesBrowsingCriteria criteria, DynamicFeaturesBrowsingDelegate hdlP, object oArg)
        {
            if (criteria == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("criteria"));
            if (hdlP == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("hdlP"));

            CheckIsTriangulated();
            BrowseDynamicFeatures(criteria, DTMDynamicFeatureType.TriangleEdge, hdlP, oArg);
        }

        /// <summary> Initializes the DTM instance by an external handle of a Bentley DTM . </summary>
        ///
        /// <exception cref="ArgumentNullException"> Thrown when one or more required arguments are null. </exception>
        ///
        /// <param name="handle"> The external handle of a Bentley DTM . </param>
        ///
        /// <returns> The DTM instance . </returns>
        public static unsafe DTM FromHandle(IntPtr handle)
        {
            // Rejects a zero handle here with the parameter name. Otherwise the failure would come
            // later from Handle with a less specific message.
            if (handle.ToPointer() == null)
                throw ThrowingPolicy.Apply(new ArgumentNullException("handle"));

            return new DTM((BcDTM*)handle.ToPointer());
        }

        /// <summary> Converts the units of the DTM coordinates. </summary>
        ///
        /// <param name="xyFactor"> Scaling factor for X and Y. </param>
        /// <param name="zFactor">  Scaling factor for Z. </param>
        public unsafe void ConvertUnits(double xyFactor, double zFactor)
        {
            // Both factors are passed straight through with no range check here. Any validation of
            // zero or negative values is up to the native call.
            DTMException.CheckForErrorStatus((int)Module1.aee(Handle, xyFactor, zFactor));
            GC.KeepAlive(this);
        }

        /// <summary> Gets a TIN editor. </summary>
        ///
        /// <returns> The DTM editor. </returns>
        [Obsolete("Use DTMEditor::GetDTMEditor")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public unsafe DTMTinEditor GetTinEditor()
        {
            return new DTMTinEditor(Handle);
        }

        /// <summary> Purges the underlying memory structure. </summary>
        ///
        /// <param name="flags"> The flags. </param>
        public unsafe void PurgeDTM(DTMPurgeFlags flags)
        {
            DTMException.CheckForErrorStatus((int)Module1.adj(Handle, (uint)flags));
            CheckMemoryPressure();
            GC.KeepAlive(this);
        }

        /// <summary> Gets the DTM state. </summary>
        ///
        /// <returns> The DTM state . </returns>
        public unsafe DtmState GetDtmState()
        {
            DTMState result = Module1.adr(Handle);
            GC.KeepAlive(this);
            // Converts the internal state to the public DtmState enum by a direct cast, so the two
            // enums must share their values.
            return (DtmState)result;
        }

        /// <summary> Converts the DTM into Data state. </summary>
        public unsafe void ConvertToDataState()
        {
            DTMException.CheckForErrorStatus((int)Module1.adg(Handle));
            GC.KeepAlive(this);
        }

        /// <summary> Modifies the current internal memory allocation parameters. </summary>
        ///
        /// <param name="initialPointSize">     The initial point size. </param>
        /// <param name="incrementalPointSize"> Size of the incremental point. </param>
        public unsafe void SetMemoryAllocationParameters(int initialPointSize, int incrementalPointSize)
        {
            DTMException.CheckForErrorStatus((int)Module1.adf(Handle, initialPointSize, incrementalPointSize));
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Gets or sets a value indicating whether the memory pressure is updated automatically.
        /// </summary>
        ///
        /// <value> true if automatic update memory pressure, false if not. </value>
        public bool AutoUpdateMemoryPressure
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return m_autoUpdateMemoryPressure;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                m_autoUpdateMemoryPressure = value;
                // Turning the flag on runs a check at once, so memory pressure catches up with
                // changes made while updates were off. Turning it off does nothing further.
                if (value)
                    CheckMemoryPressure();
            }
        }

        public unsafe void Commit()
        {
            Module1.acp(Handle, DTMAccessMode.Writable);
            GC.KeepAlive(this);
        }

        public unsafe void Clean()
        {
            DTMException.CheckForErrorStatus((int)Module1.acl(Handle));
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Releases the resources.
        /// </summary>
        ///
        /// <param name="disposing"> true to release managed resources as well. </param>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Both branches pass the same flag through. true also releases managed resources,
            // while false is the path that releases only the native side.
            if (disposing)
                InternalDispose(true);
            else
                InternalDispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            // Suppressed after the release, so finalization does not run the cleanup a second
            // time.
            GC.SuppressFinalize(this);
        }
    }
}
