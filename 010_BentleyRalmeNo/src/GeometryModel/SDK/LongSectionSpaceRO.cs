#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.LongSectionSpace.
    /// </summary>
    internal class LongSectionSpaceRO : global::Bentley.RalmeNo.GeometryModel.SDK.LongSectionSpace
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native long section space pointer straight to the base wrapper. Nothing is
        /// added here, so every read is served by the base type.
        /// </summary>
        protected internal unsafe LongSectionSpaceRO(global::Bentley.Cif.GeometryModel.SDK.LongSectionSpace* native) : base(native)
        {
        }

        #endregion
    } // end of LongSectionSpaceRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
