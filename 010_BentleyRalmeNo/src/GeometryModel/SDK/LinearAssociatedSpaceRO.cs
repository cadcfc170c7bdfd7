#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace.
    /// </summary>
    internal class LinearAssociatedSpaceRO : global::Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native linear associated space pointer unchanged to the base wrapper. This
        /// class keeps no state of its own, so reads use the base type's accessors.
        /// </summary>
        protected internal unsafe LinearAssociatedSpaceRO(global::Bentley.Cif.GeometryModel.SDK.LinearAssociatedSpace* native) : base(native)
        {
        }

        #endregion
    } // end of LinearAssociatedSpaceRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
