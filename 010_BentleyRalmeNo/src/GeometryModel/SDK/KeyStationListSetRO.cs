#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.KeyStationListSet.
    /// </summary>
    internal class KeyStationListSetRO : global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationListSet
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native key station list set pointer unchanged to the base wrapper. This class
        /// keeps no state, so every read relies on the base type's accessors.
        /// </summary>
        protected internal unsafe KeyStationListSetRO(global::Bentley.Cif.GeometryModel.SDK.KeyStationListSet* native) : base(native)
        {
        }

        #endregion
    } // end of KeyStationListSetRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
