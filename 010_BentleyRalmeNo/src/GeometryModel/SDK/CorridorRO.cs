#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.Corridor.
    /// </summary>
    internal class CorridorRO : global::Bentley.RalmeNo.GeometryModel.SDK.Corridor
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native corridor pointer unchanged to the base wrapper. This subclass adds no
        /// state, so every read goes through the base type.
        /// </summary>
        protected internal unsafe CorridorRO(global::Bentley.Cif.GeometryModel.SDK.Corridor* native) : base(native)
        {
        }

        #endregion
    } // end of CorridorRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
