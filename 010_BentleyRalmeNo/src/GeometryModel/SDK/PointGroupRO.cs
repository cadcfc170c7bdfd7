#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.PointGroup.
    /// </summary>
    internal class PointGroupRO : global::Bentley.RalmeNo.GeometryModel.SDK.PointGroup
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native point group pointer unchanged to the base wrapper. This subclass holds
        /// no fields, so every read goes through the base type.
        /// </summary>
        protected internal unsafe PointGroupRO(global::Bentley.Cif.GeometryModel.SDK.PointGroup* native) : base(native)
        {
        }

        #endregion
    } // end of PointGroupRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
