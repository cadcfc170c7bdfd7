#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.PointGeometryPresentation.
    /// </summary>
    internal class PointGeometryPresentationRO : global::Bentley.RalmeNo.GeometryModel.SDK.PointGeometryPresentation
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native point geometry presentation pointer straight to the base wrapper. No
        /// fields are added here, so every read goes through the base accessors.
        /// </summary>
        protected internal unsafe PointGeometryPresentationRO(global::Bentley.Cif.GeometryModel.SDK.PointGeometryPresentation* native) : base(native)
        {
        }

        #endregion
    } // end of PointGeometryPresentationRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
