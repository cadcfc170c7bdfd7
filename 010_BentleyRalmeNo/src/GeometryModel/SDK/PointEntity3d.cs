#region

using System.Runtime.CompilerServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Mutator support accessor methods for abstract type Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d.
    /// </summary>
    public abstract class PointEntity3d : global::Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// The pointer is upcast to a consensus item for the base. GetNativeP depends on it
        /// originally being a native 3D point entity.
        /// </summary>
        internal unsafe PointEntity3d(global::Bentley.Cif.GeometryModel.SDK.PointEntity3d* native) : base((Bentley.Cif.SDK.ConsensusItem*) native)
        {
        }

        /// <summary>
        /// Returns the <see cref="global::Bentley.Cif.GeometryModel.SDK.PointEntity3d"/> native pointer.
        /// </summary>
        internal unsafe Bentley.Cif.GeometryModel.SDK.PointEntity3d* GetNativeP()
        {
            // The cast is unchecked. It holds only because the constructor takes a native 3D point
            // entity pointer.
            return (Bentley.Cif.GeometryModel.SDK.PointEntity3d*) m_native;
        }

        #endregion
    } // end of PointEntity3dMutator
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
