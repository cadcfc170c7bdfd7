#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.LinearGeometryPresentation.
    /// </summary>
    internal class LinearGeometryPresentationRO : global::Bentley.RalmeNo.GeometryModel.SDK.LinearGeometryPresentation
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native linear geometry presentation pointer unchanged to the base wrapper.
        /// This subclass adds no state, so all reads rely on the base type.
        /// </summary>
        protected internal unsafe LinearGeometryPresentationRO(global::Bentley.Cif.GeometryModel.SDK.LinearGeometryPresentation* native) : base(native)
        {
        }

        #endregion
    } // end of LinearGeometryPresentationRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
