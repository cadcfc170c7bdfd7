#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.CurveWidening.
    /// </summary>
    internal class CurveWideningRO : global::Bentley.RalmeNo.GeometryModel.SDK.CurveWidening
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native curve widening pointer straight to the base wrapper. No fields are
        /// added, so all reads rely on the base type's accessors.
        /// </summary>
        protected internal unsafe CurveWideningRO(global::Bentley.Cif.GeometryModel.SDK.CurveWidening* native) : base(native)
        {
        }

        #endregion
    } // end of CurveWideningRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
