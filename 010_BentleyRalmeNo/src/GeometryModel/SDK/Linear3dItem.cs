namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe ConsensusItem = Bentley.Cif.SDK.ConsensusItem;
    using unsafe NativeLinear3d = Bentley.Cif.GeometryModel.SDK.Linear3dItem;

    /// <summary>
    /// Strongly typed base class for Linear3d
    /// </summary>
    public abstract class Linear3dItem : FeaturizedModelEntity
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        protected unsafe Linear3dItem(ConsensusItem* native)
        : base(native)
        {
        }
    }
}
