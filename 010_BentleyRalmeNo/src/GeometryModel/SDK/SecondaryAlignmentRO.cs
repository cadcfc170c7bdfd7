#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.SecondaryAlignment.
    /// </summary>
    internal class SecondaryAlignmentRO : global::Bentley.RalmeNo.GeometryModel.SDK.SecondaryAlignment
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native secondary alignment pointer unchanged to the base wrapper. No extra
        /// state lives here, so reads rely entirely on the base type.
        /// </summary>
        protected internal unsafe SecondaryAlignmentRO(global::Bentley.Cif.GeometryModel.SDK.SecondaryAlignment* native) : base(native)
        {
        }

        #endregion
    } // end of SecondaryAlignmentRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
