#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Mutator support accessor methods for abstract type Bentley.RalmeNo.GeometryModel.SDK.PlanSpace.
    /// </summary>
    public abstract class PlanSpace : global::Bentley.RalmeNo.GeometryModel.SDK.GeometricSpace
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// The native plan space pointer is upcast to a geometric space, because that is the type
        /// the base wrapper's constructor takes.
        /// </summary>
        internal unsafe PlanSpace(global::Bentley.Cif.GeometryModel.SDK.PlanSpace* native) : base((Bentley.Cif.GeometryModel.SDK.GeometricSpace*) native)
        {
        }


        #endregion
    } // end of PlanSpaceMutator
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
