#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.PlanNamedBoundary.
    /// </summary>
    internal class PlanNamedBoundaryRO : global::Bentley.RalmeNo.GeometryModel.SDK.PlanNamedBoundary
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native plan named boundary pointer unchanged to the base wrapper. This class
        /// holds no fields, so reads come entirely from the base type.
        /// </summary>
        protected internal unsafe PlanNamedBoundaryRO(global::Bentley.Cif.GeometryModel.SDK.PlanNamedBoundary* native) : base(native)
        {
        }

        #endregion
    } // end of PlanNamedBoundaryRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
