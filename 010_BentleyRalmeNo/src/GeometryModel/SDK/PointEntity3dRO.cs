#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d.
    /// </summary>
    internal class PointEntity3dRO : global::Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native 3D point entity pointer straight to the base wrapper. No state is
        /// added here, so reads rely on the base accessors.
        /// </summary>
        protected internal unsafe PointEntity3dRO(global::Bentley.Cif.GeometryModel.SDK.PointEntity3d* native) : base(native)
        {
        }

        #endregion
    } // end of PointEntity3dRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
