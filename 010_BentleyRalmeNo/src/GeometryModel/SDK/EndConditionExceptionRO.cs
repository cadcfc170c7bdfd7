#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.EndConditionException.
    /// </summary>
    internal class EndConditionExceptionRO : global::Bentley.RalmeNo.GeometryModel.SDK.EndConditionException
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Hands the native end condition exception pointer unchanged to the base wrapper. This
        /// class keeps no state of its own, so every read uses the base type.
        /// </summary>
        protected internal unsafe EndConditionExceptionRO(global::Bentley.Cif.GeometryModel.SDK.EndConditionException* native) : base(native)
        {
        }

        #endregion
    } // end of EndConditionExceptionRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
