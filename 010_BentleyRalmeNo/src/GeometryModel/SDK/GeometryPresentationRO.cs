#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation.
    /// </summary>
    internal class GeometryPresentationRO : global::Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native geometry presentation pointer straight to the base wrapper. Nothing is
        /// stored here, so every read is served through the base type's accessors.
        /// </summary>
        protected internal unsafe GeometryPresentationRO(global::Bentley.Cif.GeometryModel.SDK.GeometryPresentation* native) : base(native)
        {
        }

        #endregion
    } // end of GeometryPresentationRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
