#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.ProfileNamedBoundary.
    /// </summary>
    internal class ProfileNamedBoundaryRO : global::Bentley.RalmeNo.GeometryModel.SDK.ProfileNamedBoundary
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native profile named boundary pointer straight to the base wrapper. No state
        /// is added here, so every read relies on the base accessors.
        /// </summary>
        protected internal unsafe ProfileNamedBoundaryRO(global::Bentley.Cif.GeometryModel.SDK.ProfileNamedBoundary* native) : base(native)
        {
        }

        #endregion
    } // end of ProfileNamedBoundaryRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
