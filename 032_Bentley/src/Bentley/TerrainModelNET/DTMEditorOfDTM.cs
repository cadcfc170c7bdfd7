namespace Bentley.TerrainModelNET
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security;
    using Bentley.GeometryNET;
    using Bentley.TerrainModel;

    public partial class DTMEditor
    {
        /// <summary> The editor of the DTM (the one DTM.GetTinEditor's callers are pointed to). </summary>
        public static DTMEditor GetDTMEditor(DTM dtm)
        {
            return new DTMEditor(dtm);
        }

        /// <summary> Selects the triangulation vertex at the point; false when there is none there. </summary>
        public unsafe bool SelectVertex(DPoint3d point)
        {
            bool result = DTMEditorNative.SelectVertex(m_editor, point);
            GC.KeepAlive(this);
            return result;
        }

        /// <summary> Selects the feature at the point (with its whole run of points when asked); false when there is none there. </summary>
        public unsafe bool SelectFeature(DPoint3d point, bool wholeFeature)
        {
            bool result = DTMEditorNative.SelectFeature(m_editor, point, wholeFeature);
            GC.KeepAlive(this);
            return result;
        }

        /// <summary> Selects the triangle the point lies in; false when there is none there. </summary>
        public unsafe bool SelectTriangle(DPoint3d point)
        {
            bool result = DTMEditorNative.SelectTriangle(m_editor, point);
            GC.KeepAlive(this);
            return result;
        }

        /// <summary> Selects the triangle edge nearest the point; false when there is none there. </summary>
        public unsafe bool SelectLine(DPoint3d point)
        {
            bool result = DTMEditorNative.SelectLine(m_editor, point);
            GC.KeepAlive(this);
            return result;
        }
    }

    internal static class DTMEditorNative
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern unsafe bool SelectVertex(ITMEditor* editor, DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern unsafe bool SelectFeature(ITMEditor* editor, DPoint3d point, [MarshalAs(UnmanagedType.U1)] bool wholeFeature);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern unsafe bool SelectTriangle(ITMEditor* editor, DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern unsafe bool SelectLine(ITMEditor* editor, DPoint3d point);
    }
}
