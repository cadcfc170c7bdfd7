#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.KeyStationList.
    /// </summary>
    internal class KeyStationListRO : global::Bentley.RalmeNo.GeometryModel.SDK.KeyStationList
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native key station list pointer straight to the base wrapper. Nothing is
        /// added here, so all reads are served by the base type.
        /// </summary>
        protected internal unsafe KeyStationListRO(global::Bentley.Cif.GeometryModel.SDK.KeyStationList* native) : base(native)
        {
        }

        #endregion
    } // end of KeyStationListRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
