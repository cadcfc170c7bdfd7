#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides.
    /// </summary>
    internal class RoleSetOverridesRO : global::Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native role set overrides pointer unchanged to the base wrapper. This class
        /// keeps no fields, so reads rely entirely on the base accessors.
        /// </summary>
        protected internal unsafe RoleSetOverridesRO(global::Bentley.Cif.GeometryModel.SDK.RoleSetOverrides* native) : base(native)
        {
        }

        #endregion
    } // end of RoleSetOverridesRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
