#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.StationPoint.
    /// </summary>
    internal class StationPointRO : global::Bentley.RalmeNo.GeometryModel.SDK.StationPoint
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native station point pointer straight to the base wrapper. Nothing is stored
        /// here, so every read is served by the base type.
        /// </summary>
        protected internal unsafe StationPointRO(global::Bentley.Cif.GeometryModel.SDK.StationPoint* native) : base(native)
        {
        }

        #endregion
    } // end of StationPointRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
