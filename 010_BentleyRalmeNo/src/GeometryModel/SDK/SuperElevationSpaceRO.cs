#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSpace.
    /// </summary>
    internal class SuperElevationSpaceRO : global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSpace
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native superelevation space pointer straight to the base wrapper. No state is
        /// added here, so all reads rely on the base type's accessors.
        /// </summary>
        protected internal unsafe SuperElevationSpaceRO(global::Bentley.Cif.GeometryModel.SDK.SuperElevationSpace* native) : base(native)
        {
        }

        #endregion
    } // end of SuperElevationSpaceRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
