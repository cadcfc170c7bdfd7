#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.Role.
    /// </summary>
    internal class RoleRO : global::Bentley.RalmeNo.GeometryModel.SDK.Role
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native role pointer straight to the base wrapper. No state is added, so every
        /// read goes through the base type.
        /// </summary>
        protected internal unsafe RoleRO(global::Bentley.Cif.GeometryModel.SDK.Role* native) : base(native)
        {
        }

        #endregion
    } // end of RoleRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
