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
    }

    internal static class DTMEditorNative
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
        [SuppressUnmanagedCodeSecurity]
        [return: MarshalAs(UnmanagedType.U1)]
        internal static extern unsafe bool SelectVertex(ITMEditor* editor, DPoint3d point);
    }
}
