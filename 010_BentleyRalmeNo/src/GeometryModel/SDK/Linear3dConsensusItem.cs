namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeLinear3d = Bentley.Cif.GeometryModel.SDK.Linear3dItem;
    using unsafe NativeLinear3dConsensusItem = Bentley.Cif.GeometryModel.SDK.Linear3dConsensusItem;

    /// <summary>
    /// Strongly typed base class for Linear3d
    /// </summary>
    public abstract class Linear3dConsensusItem : FeaturizedModelEntity
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe Linear3dConsensusItem(NativeLinear3dConsensusItem* native)
        : base((Cif.SDK.ConsensusItem*)native)
        {
        }

        /// <summary>
        /// Reinterprets the base native handle; valid only when the object was created from a
        /// native consensus item of this type.
        /// </summary>
        internal unsafe NativeLinear3dConsensusItem* GetNativeP()
        {
            return (NativeLinear3dConsensusItem*)this.m_native;
        }
    }
}
