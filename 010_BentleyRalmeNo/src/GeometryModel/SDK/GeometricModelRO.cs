#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.GeometricModel.
    /// </summary>
    internal class GeometricModelRO : global::Bentley.RalmeNo.GeometryModel.SDK.GeometricModel
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native geometric model pointer to the base wrapper unchanged. No state is
        /// added, so the base type serves every read.
        /// </summary>
        protected internal unsafe GeometricModelRO(global::Bentley.Cif.GeometryModel.SDK.GeometricModel* native) : base(native)
        {
        }

        #endregion
    } // end of GeometricModelRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
