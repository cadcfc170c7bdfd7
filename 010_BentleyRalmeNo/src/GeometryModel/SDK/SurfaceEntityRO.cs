#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.SurfaceEntity.
    /// </summary>
    internal class SurfaceEntityRO : global::Bentley.RalmeNo.GeometryModel.SDK.SurfaceEntity
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Takes a pointer to the native Surface type rather than a type named SurfaceEntity, and
        /// passes it unchanged to the base wrapper.
        /// </summary>
        protected internal unsafe SurfaceEntityRO(global::Bentley.Cif.GeometryModel.SDK.Surface* native) : base(native)
        {
        }

        #endregion
    } // end of SurfaceEntityRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
