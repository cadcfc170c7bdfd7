#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.GeometricSpace.
    /// </summary>
    internal class GeometricSpaceRO : global::Bentley.RalmeNo.GeometryModel.SDK.GeometricSpace
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native geometric space pointer unchanged to the base wrapper. This subclass
        /// stores no fields, so all reads come from the base type.
        /// </summary>
        protected internal unsafe GeometricSpaceRO(global::Bentley.Cif.GeometryModel.SDK.GeometricSpace* native) : base(native)
        {
        }

        #endregion
    } // end of GeometricSpaceRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
