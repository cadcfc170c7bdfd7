#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.Cant.
    /// </summary>
    internal class CantRO : global::Bentley.RalmeNo.GeometryModel.SDK.Cant
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native cant pointer unchanged to the base wrapper. This subclass holds no
        /// state of its own, so reads use the base accessors.
        /// </summary>
        protected internal unsafe CantRO(global::Bentley.Cif.GeometryModel.SDK.Cant* native) : base(native)
        {
        }


        #endregion
    } // end of CantRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
