namespace Bentley.TerrainModelNET
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using Bentley.GeometryNET;
    using Bentley.TerrainModel;

    public partial class WaterAnalysisResultItem : IDisposable
    {
        private unsafe Bentley.TerrainModel.WaterAnalysisResultItem* m_native;

        /// <summary>
        /// The base item is none of the three kinds, so each of these casts returns null here;
        /// callers must check for null before using the result.
        /// </summary>
        public virtual WaterAnalysisResultPoint AsPoint() {
            return null;
        }

        public virtual WaterAnalysisResultStream AsStream() {
            return null;
        }

        public virtual WaterAnalysisResultPond AsPond() {
            return null;
        }
        /// <summary>
        /// Return the total volume of the water in the pond.
        /// </summary>
        public unsafe double WaterVolume {
            get {
                double _ret = NativeMethods.GetWaterVolume(m_native);
                // Keeps this wrapper reachable until the native call has returned. Without it the
                // object could become unreachable once m_native has been read, and the release
                // path could free the native item while GetWaterVolume is still using the pointer.
                GC.KeepAlive(this);
                return _ret;
            }
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void
        Dispose
        (
        [MarshalAs(UnmanagedType.U1)]
        bool disposing
        )
        {
            // Both branches release the native object, so it is freed whether disposing is true or
            // false. The return in this branch changes nothing.
            if (disposing) {
                ReleaseNative();
                return;
            } else {
                ReleaseNative();
            }
        }
        public
        void
        Dispose
        (
        )
        {
            // Release comes first and finalization is suppressed after it. If Dispose(true)
            // throws, SuppressFinalize is never reached, so the false path can still release the
            // native object later.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

    }

    public partial class WaterAnalysis : IDisposable
    {
        private unsafe Bentley.TerrainModel.WaterAnalysis* m_analysis;
        private DTM m_dtm;

        public enum ZeroSlopeTraceOption
        {
            /// <summary>
            /// No zero slope analysis will be performed when performing water analysis. Flow stopps at flat areas.
            /// </summary>
            None = 0,
            /// <summary>
            /// Continue water flow analysis through flat areas using the direction of the slope prior to entering the
            /// flat area. This option is useful to flow water through small flat areas, e.g. regions with zero slope
            /// created through TIN editing.
            /// </summary>
            TraceLastAngle = 1,
            /// <summary>
            /// Perform pond analysis of flat areas, which represents areas in which water would pond when flowing
            /// downhill and reaching a zero slope area. In these areas the water would raise until it flows again downward.
            /// Use the pond-specific MinPondratio and MinPondVolume options to fine-tune analysis results. This option
            /// is also used when performing design drainage construction.
            /// </summary>
            Pond = 2
        }
        /// <summary>
        /// The elevation tolerance used during pond analysis. If necessary, ponds that have min-max elevations that
        /// are within this tolerance are merged into one pond. Default tolerance is 0.1.
        /// </summary>
        public unsafe double PondElevationTolerance {
            get {
                double _ret = NativeMethods.GetPondElevationTolerance(m_analysis);
                // Holds the wrapper alive until the native getter returns, for the same reason as
                // in WaterVolume.
                GC.KeepAlive(this);
                return _ret;
            }
            set {
                // The value goes to the native analysis as given; nothing here checks its sign or
                // range.
                NativeMethods.SetPondElevationTolerance(m_analysis, value);
                GC.KeepAlive(this);
            }
        }
        /// <summary>
        /// The minimum pond volume after which pond analysis begins. By default this is not set (i.e. has negative value).
        /// According to FHWA documentation, ZERO can be computationally expensive, and setting a minimum volume of
        /// 10 cubic (Working Units ^ 3) is recommended but not required.
        /// </summary>
        public unsafe double PondVolumeTolerance {
            get {
                double _ret = NativeMethods.GetPondVolumeTolerance(m_analysis);
                GC.KeepAlive(this);
                return _ret;
            }
            set {
                // A negative value is passed through unchanged. Per the summary, a negative value
                // means the tolerance is not set.
                NativeMethods.SetPondVolumeTolerance(m_analysis, value);
                GC.KeepAlive(this);
            }
        }
        /// <summary>
        /// The minimum depth used in analysis. The default value is 0.1. When the depth of a ponding area is less than the
        /// minimum value it is removed from the analysis.
        /// </summary>
        public unsafe double MinimumDepth {
            get {
                double _ret = NativeMethods.GetMinimumDepth(m_analysis);
                GC.KeepAlive(this);
                return _ret;
            }
            set {
                NativeMethods.SetMinimumDepth(m_analysis, value);
                GC.KeepAlive(this);
            }
        }
        [HandleProcessCorruptedStateExceptions]
        protected virtual void
        Dispose
        (
        [MarshalAs(UnmanagedType.U1)]
        bool disposing
        )
        {
            // Native release happens on both paths, matching WaterAnalysisResultItem.
            if (disposing) {
                ReleaseNative();
                return;
            } else {
                ReleaseNative();
            }
        }
        public
        void
        Dispose
        (
        )
        {
            // Suppressing finalization after the release means a throw from Dispose(true) still
            // leaves the false path available.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

    }

    /// <summary>
    /// DTM Editor class.
    /// </summary>
    public partial class DTMEditor : IDisposable
    {
        private unsafe Bentley.TerrainModel.ITMEditor* m_editor;

        /// <summary>
        /// These values must stay in step with Bentley.TerrainModel.ITMEditor.SelectionState,
        /// because CurrentSelectionState casts the native value straight to this enum.
        /// </summary>
        public enum SelectionState
        {
            None = 0,
            Point = 1,
            Line = 2,
            Triangle = 3,
            Feature = 4,
            TrianglesByLine = 5
        }
        /// <summary>
        /// Start dynamic drawing
        /// </summary>
        public unsafe void
        StartDynamics
        (
        )
        {
            // Holds the editor wrapper alive until the native call returns, so m_editor cannot be
            // released while it is in use.
            NativeMethods.StartDynamics(m_editor);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Stop dynamic drawing
        /// </summary>
        public unsafe void
        EndDynamics
        (
        )
        {
            NativeMethods.EndDynamics(m_editor);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Clear selection
        /// </summary>
        public unsafe void
        ClearSelection
        (
        )
        {
            NativeMethods.ClearSelection(m_editor);
            GC.KeepAlive(this);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public
        bool
        SelectTrianglesByLine
        (
        DPoint3d [] pts
        )
        {
            // Convenience overload that always passes false as the second argument of the
            // two-argument overload.
            return SelectTrianglesByLine(pts, false);
        }

        /// <summary>
        /// Return type of currently selected feature
        /// </summary>
        public unsafe DTMFeatureType SelectedFeatureType {
            get {
                global::DTMFeatureType _ret = NativeMethods.GetSelectedFeatureType(m_editor);
                GC.KeepAlive(this);
                // The cast relies on the managed DTMFeatureType sharing the numeric values of the
                // global native type. Nothing checks the value, so an unknown one comes through as
                // an undefined member.
                return (DTMFeatureType)_ret;
            }
        }

        /// <summary>
        /// Return user tag of currently selected feature
        /// </summary>
        public unsafe long SelectedUserTag {
            get {
                long _ret = NativeMethods.GetSelectedUserTag(m_editor);
                GC.KeepAlive(this);
                return _ret;
            }
        }

        /// <summary>
        /// Returns current selection state of ITMEditor
        /// </summary>
        public unsafe SelectionState CurrentSelectionState {
            get {
                Bentley.TerrainModel.ITMEditor.SelectionState _ret = NativeMethods.GetSelectionState(m_editor);
                GC.KeepAlive(this);
                // A native state with no matching member here is not rejected; the cast yields an
                // undefined SelectionState value.
                return (SelectionState)_ret;
            }
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public
        bool
        AddVertex
        (
        DPoint3d pt
        )
        {
            // Convenience overload that always passes true as the second argument of the
            // two-argument overload.
            return AddVertex(pt, true);
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public
        bool
        MoveVertex
        (
        DPoint3d pt
        )
        {
            // Convenience overload that always passes true as the second argument of the
            // two-argument overload.
            return MoveVertex(pt, true);
        }

        /// <summary>
        /// Delete the current selected point vertex, if the vertex is generated as an internal vertex
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        DeleteVertex
        (
        )
        {
            // The native call returns a status code where zero means success, so any nonzero code
            // becomes false.
            bool _ret = NativeMethods.DeleteVertex(m_editor) == 0;
            GC.KeepAlive(this);
            // This yields the same value as _ret; the byte round trip does not change the result
            // that is marshalled as U1.
            return (byte) (_ret ? 1 : 0) != 0;
        }

        /// <summary>
        /// Swap the position of the currently selected line
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        SwapLine
        (
        )
        {
            // A zero status from the native swap means success; every other code becomes false.
            bool _ret = NativeMethods.SwapLine(m_editor) == 0;
            GC.KeepAlive(this);
            return (byte) (_ret ? 1 : 0) != 0;
        }

        /// <summary>
        /// Delete the currently selected line, will only delete the line if the line is generated as an internal line
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        DeleteLine
        (
        )
        {
            // A zero status means the line was deleted; any other code becomes false.
            bool _ret = NativeMethods.DeleteLine(m_editor) == 0;
            GC.KeepAlive(this);
            return (byte) (_ret ? 1 : 0) != 0;
        }

        /// <summary>
        /// Delete the currently selected feature. Only the vertex, line, and trianlges from its sub-type UserFeatureOwnership
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        DeleteFeature
        (
        )
        {
            // A zero status means the feature was deleted; any other code becomes false.
            bool _ret = NativeMethods.DeleteFeature(m_editor) == 0;
            GC.KeepAlive(this);
            return (byte) (_ret ? 1 : 0) != 0;
        }

        /// <summary>
        /// Delete the current selected triangle, unless all triangles are created as internal triangles
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        DeleteTriangle
        (
        )
        {
            // A zero status means the triangle was deleted; any other code becomes false.
            bool _ret = NativeMethods.DeleteTriangle(m_editor) == 0;
            GC.KeepAlive(this);
            return (byte) (_ret ? 1 : 0) != 0;
        }

        /// <summary>
        /// Delete all selected triangles, unless all triangles are generated as internal triangles
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        DeleteTrianglesByLine
        (
        )
        {
            // This acts on the triangles chosen by SelectTrianglesByLine. A zero status means
            // success.
            bool _ret = NativeMethods.DeleteTrianglesByLine(m_editor) == 0;
            GC.KeepAlive(this);
            return (byte) (_ret ? 1 : 0) != 0;
        }

        /// <summary>
        /// Returns whether the current selected point vertex can be deleted
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        CanDeleteVertex
        (
        )
        {
            // Unlike the delete methods, the native check already returns a bool, so no status
            // mapping is needed.
            bool _ret = NativeMethods.CanDeleteVertex(m_editor);
            GC.KeepAlive(this);
            return _ret;
        }

        /// <summary>
        /// Returns whether the current selected line can be deleted
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        CanDeleteLine
        (
        )
        {
            bool _ret = NativeMethods.CanDeleteLine(m_editor);
            GC.KeepAlive(this);
            return _ret;
        }

        /// <summary>
        /// Returns whether the current selected triangle can be deleted
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        CanDeleteTriangle
        (
        )
        {
            bool _ret = NativeMethods.CanDeleteTriangle(m_editor);
            GC.KeepAlive(this);
            return _ret;
        }

        /// <summary>
        /// Returns whether the current selected line can be swapped
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        CanSwapLine
        (
        )
        {
            bool _ret = NativeMethods.CanSwapLine(m_editor);
            GC.KeepAlive(this);
            return _ret;
        }

        /// <summary>
        /// Returns whether the selected triangles can be deleted
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe bool
        CanDeleteTrianglesByLine
        (
        )
        {
            bool _ret = NativeMethods.CanDeleteTrianglesByLine(m_editor);
            GC.KeepAlive(this);
            return _ret;
        }

        /// <summary>
        /// Get or set whether internal vertices, lines, or triangles can be deleted
        /// </summary>
        public unsafe bool CanDeleteInternalTriangles {
            [return: MarshalAs(UnmanagedType.U1)]
            get {
                bool _ret = NativeMethods.GetCanDeleteInternalTriangles(m_editor);
                GC.KeepAlive(this);
                return _ret;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set {
                NativeMethods.SetCanDeleteInternalTriangles(m_editor, value);
            }
        }

        /// <summary>
        /// Set the user tag for the TIN, and for any new vertices, lines or features added to the TIN.
        /// </summary>
        public unsafe long UserTag {
            get {
                long _ret = NativeMethods.GetUserTag(m_editor);
                GC.KeepAlive(this);
                return _ret;
            }
            set {
                NativeMethods.SetUserTag(m_editor, value);
            }
        }

        /// <summary>
        /// Flag used to see if rollback is performed when an invalid edit operation is performed on the TIN.
        /// </summary>
        public unsafe bool UseRollback {
            [return: MarshalAs(UnmanagedType.U1)]
            get {
                bool _ret = NativeMethods.GetUseRollback(m_editor);
                GC.KeepAlive(this);
                return _ret;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set {
                NativeMethods.SetUseRollback(m_editor, value);
            }
        }
        /// <summary>
        /// Both paths release the native editor, as in the other wrappers.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void
        Dispose
        (
        [MarshalAs(UnmanagedType.U1)]
        bool disposing
        )
        {
            if (disposing) {
                ReleaseNative();
                return;
            } else {
                ReleaseNative();
            }
        }
        public
        void
        Dispose
        (
        )
        {
            // Release happens before suppressing finalization, so a throw during release leaves
            // the false path available.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

    }
}
