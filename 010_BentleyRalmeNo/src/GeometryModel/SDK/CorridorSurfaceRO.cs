#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.CorridorSurface.
    /// </summary>
    internal class CorridorSurfaceRO : global::Bentley.RalmeNo.GeometryModel.SDK.CorridorSurface
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native corridor surface pointer straight to the base wrapper. Nothing is
        /// stored here, so all reads come from the base accessors.
        /// </summary>
        protected internal unsafe CorridorSurfaceRO(global::Bentley.Cif.GeometryModel.SDK.CorridorSurface* native) : base(native)
        {
        }

        #endregion
    } // end of CorridorSurfaceRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
