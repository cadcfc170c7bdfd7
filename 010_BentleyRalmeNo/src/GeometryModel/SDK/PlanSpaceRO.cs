#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.PlanSpace.
    /// </summary>
    internal class PlanSpaceRO : global::Bentley.RalmeNo.GeometryModel.SDK.PlanSpace
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native plan space pointer straight to the base wrapper. No fields are added,
        /// so all reads come from the base type.
        /// </summary>
        protected internal unsafe PlanSpaceRO(global::Bentley.Cif.GeometryModel.SDK.PlanSpace* native) : base(native)
        {
        }

        #endregion
    } // end of PlanSpaceRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
