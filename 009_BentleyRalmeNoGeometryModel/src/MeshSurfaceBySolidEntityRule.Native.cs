// MeshSurfaceBySolidEntityRule's other half: the mesh of the referenced solid, faceted by the solid kernel. The solid
// kernel is native and not in the tree, so the member is declared without a body, as the other native halves are.
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
{
    public partial class MeshSurfaceBySolidEntityRule
    {
        /// <summary>The mesh of the referenced solid entity's surface; null when there is none.</summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private extern MeshElement ConstructTarget();
    }
}
