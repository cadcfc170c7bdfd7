#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.Alignment.
    /// </summary>
    internal class AlignmentRO : global::Bentley.RalmeNo.GeometryModel.SDK.Alignment
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native alignment pointer straight to the base wrapper. This class adds no
        /// state, so every read goes through the base type's accessors.
        /// </summary>
        protected internal unsafe AlignmentRO(global::Bentley.Cif.GeometryModel.SDK.Alignment* native) : base(native)
        {
        }

        #endregion
    } // end of AlignmentRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
