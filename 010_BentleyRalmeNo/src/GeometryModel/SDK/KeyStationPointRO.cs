#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.KeyStationPoint.
    /// </summary>
    internal class KeyStationPointRO : global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationPoint
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native key station point pointer straight to the base wrapper. Nothing is
        /// added here, so all reads are served by the base type.
        /// </summary>
        protected internal unsafe KeyStationPointRO(global::Bentley.Cif.GeometryModel.SDK.KeyStationPoint* native) : base(native)
        {
        }

        #endregion
    } // end of KeyStationPointRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
