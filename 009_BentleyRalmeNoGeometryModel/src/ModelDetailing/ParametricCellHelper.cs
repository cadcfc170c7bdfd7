// The parametric cell kernel the portal rule reads a cell's solids and outlines through. It runs in the native cell
// kernel, which is not in the tree, so its members are declared without bodies, as the other native halves are.
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry.ParametricCell;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
    internal class ParametricCellHelper
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern ParametricCellHelper GetInstance();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal extern bool GetMeshFormParametricCell(ParametricCellElement cell, List<PolyfaceHeader> meshes);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal extern bool GetCurveVectorFromParametricCell(ParametricCellElement cell, List<CurveVector> outlines);
    }
}
