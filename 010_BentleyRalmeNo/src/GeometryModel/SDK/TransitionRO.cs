#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Read-only support accessor methods for concrete type Bentley.RalmeNo.GeometryModel.SDK.Transition.
    /// </summary>
    internal class TransitionRO : global::Bentley.RalmeNo.GeometryModel.SDK.Transition
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// Passes the native transition pointer straight to the base wrapper. This subclass adds no
        /// fields, so all reads come from the base accessors.
        /// </summary>
        protected internal unsafe TransitionRO(global::Bentley.Cif.GeometryModel.SDK.Transition* native) : base(native)
        {
        }

        #endregion
    } // end of TransitionRO
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
