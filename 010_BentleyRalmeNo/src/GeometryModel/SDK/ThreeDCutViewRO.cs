#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.ThreeDCutView.
    /// </summary>
    internal class ThreeDCutViewRO : global::Bentley.RalmeNo.GeometryModel.SDK.ThreeDCutView
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native 3D cut view pointer straight to the base wrapper. No fields are added,
        /// so all reads come from the base type.
        /// </summary>
        protected internal unsafe ThreeDCutViewRO(global::Bentley.Cif.GeometryModel.SDK.ThreeDCutView* native) : base(native)
        {
        }

        #endregion
    } // end of ThreeDCutViewRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
