#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.AlignmentProxy.
    /// </summary>
    internal class AlignmentProxyRO : global::Bentley.RalmeNo.GeometryModel.SDK.AlignmentProxy
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native alignment proxy pointer unchanged to the base wrapper. Nothing is
        /// added here, so all reads come from the base type.
        /// </summary>
        protected internal unsafe AlignmentProxyRO(global::Bentley.Cif.GeometryModel.SDK.AlignmentProxy* native) : base(native)
        {
        }

        #endregion
    } // end of AlignmentProxyRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
