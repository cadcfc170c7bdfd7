#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.ConicSlope.
    /// </summary>
    internal class ConicSlopeRO : global::Bentley.RalmeNo.GeometryModel.SDK.ConicSlope
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native conic slope pointer unchanged to the base wrapper. This class stores
        /// nothing of its own, so every read uses the base type.
        /// </summary>
        protected internal unsafe ConicSlopeRO(global::Bentley.Cif.GeometryModel.SDK.ConicSlope* native) : base(native)
        {
        }

        #endregion
    } // end of ConicSlopeRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
