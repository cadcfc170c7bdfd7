#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint.
    /// </summary>
    internal class CantStationPointRO : global::Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native cant station point pointer straight to the base wrapper. No fields are
        /// added, so every read is served by the base type.
        /// </summary>
        protected internal unsafe CantStationPointRO(global::Bentley.Cif.GeometryModel.SDK.CantStationPoint* native) : base(native)
        {
        }

        #endregion
    } // end of CantStationPointRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
