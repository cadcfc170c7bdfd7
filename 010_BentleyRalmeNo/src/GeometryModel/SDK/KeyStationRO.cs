#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.KeyStation.
    /// </summary>
    internal class KeyStationRO : global::Bentley.RalmeNo.GeometryModel.SDK.KeyStation
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native key station pointer unchanged to the base wrapper. This subclass stores
        /// no fields, so every read goes through the base accessors.
        /// </summary>
        protected internal unsafe KeyStationRO(global::Bentley.Cif.GeometryModel.SDK.KeyStation* native) : base(native)
        {
        }

        #endregion
    } // end of KeyStationRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
