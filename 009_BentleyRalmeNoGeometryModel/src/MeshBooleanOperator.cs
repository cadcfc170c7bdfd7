// The mesh boolean kernel the surface entities call (a mesh combined with, or clipped by, other meshes; closed outlines
// swept into a mesh). It runs in the native geometry kernel, which is not in the tree, so its members are declared
// without bodies, as the other native halves are.
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    internal static class MeshBooleanOperator
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int DoBoolean(out PolyfaceHeader result, PolyfaceHeader mesh, IList<PolyfaceHeader> tools, SurfaceEntityBooleanMethod method);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern int DoBoolean(out PolyfaceHeader result, PolyfaceHeader mesh, IList<PolyfaceHeader> tools, SurfaceEntityBooleanMethod method, bool forceClosed);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern bool CreateProjectMesh(out PolyfaceHeader result, IList<CurveVector> outlines, DVector3d direction, double distance);
    }
}
