#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Mutator support accessor methods for abstract type Bentley.RalmeNo.GeometryModel.SDK.PointGroup.
    /// </summary>
    public abstract class PointGroup : global::Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// The pointer is upcast to a consensus item for the base. GetNativeP casts it back and
        /// assumes it is a native point group.
        /// </summary>
        internal unsafe PointGroup(global::Bentley.Cif.GeometryModel.SDK.PointGroup* native) : base((Bentley.Cif.SDK.ConsensusItem*) native)
        {
        }

        /// <summary>
        /// Returns the <see cref="global::Bentley.Cif.GeometryModel.SDK.PointGroup"/> native pointer.
        /// </summary>
        internal unsafe Bentley.Cif.GeometryModel.SDK.PointGroup* GetNativeP()
        {
            // The cast is unchecked. It is only valid because the constructor accepts nothing but
            // a native point group pointer.
            return (Bentley.Cif.GeometryModel.SDK.PointGroup*) m_native;
        }

        #endregion
    } // end of PointGroupMutator
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
