namespace Bentley.RalmeNo.GeometryModel
{
    #region TwoDSpace interface
    /// <summary>
    /// Base 2D-space interface
    /// </summary>
    public abstract class TwoDSpace : GeometricSpace
    {
        /// <summary>
        /// Get factory to create LinearEntity2d
        /// </summary>
        /// <returns><see cref="ILinearEntity2dFactory"/></returns>
        public abstract ILinearEntity2dFactory GetLinearEntity2dFactory();

        /// <summary>
        /// Get factory to create PointEntity2d
        /// </summary>
        /// <returns><see cref="IPointEntity2dFactory"/></returns>
        public abstract IPointEntity2dFactory GetPointEntity2dFactory();

        /// <summary>
        /// Get factory to create ConstrainedPointEntity2d
        /// </summary>
        /// <returns><see cref="IConstrainedPointEntity2dFactory"/></returns>
        public abstract IConstrainedPointEntity2dFactory GetConstrainedPointEntity2dFactory();
    }    
    #endregion TwoDSpace interface
}
