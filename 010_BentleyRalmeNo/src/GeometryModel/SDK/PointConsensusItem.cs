namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativePoint = Bentley.Cif.GeometryModel.SDK.PointConsensusItem;
    using unsafe NativePointConsensusItem = Bentley.Cif.GeometryModel.SDK.PointConsensusItem;

    /// <summary>
    /// Strongly typed base class for Point
    /// </summary>
    public abstract class PointConsensusItem : FeaturizedModelEntity
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe PointConsensusItem(NativePointConsensusItem* native)
        : base((Cif.SDK.ConsensusItem*)native)
        {
        }

        /// <summary>
        /// Cast assumes the held handle is a point consensus item; nothing here verifies it.
        /// </summary>
        internal unsafe NativePointConsensusItem* GetNativeP()
        {
            return (NativePointConsensusItem*)this.m_native;
        }
    }
}
