#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Mutator support accessor methods for abstract type Bentley.RalmeNo.GeometryModel.SDK.LinearEntity2dInSection.
    /// </summary>
    public abstract class LinearEntity2dInSection : global::Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// The native pointer is cast up to the shared consensus item base type, because that is
        /// the type the featurized entity base constructor accepts.
        /// </summary>
        protected internal unsafe LinearEntity2dInSection(global::Bentley.Cif.GeometryModel.SDK.LinearEntity2dInSection* native) : base((Bentley.Cif.SDK.ConsensusItem*) native)
        {
        }

        /// <summary>
        /// Removes all intervals; does nothing unless overridden.
        /// </summary>
        protected virtual void _RemoveAllIntervals()
        {
        }

        /// <summary>
        /// Removes all intervals.
        /// </summary>
        public void RemoveAllIntervals()
        {
            // Delegates to the virtual hook, so a call on a type that does not override it
            // silently removes nothing and raises no error.
            _RemoveAllIntervals();
        }

        #endregion
    } // end of LinearEntity2dInSectionMutator
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
