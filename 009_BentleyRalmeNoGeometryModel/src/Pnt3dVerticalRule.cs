using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Pnt3dVerticalRule
    /// This class implement base vertical rule that calculates point Z value.
    /// </summary>
    public abstract class Pnt3dVerticalRule : BaseGeometricRule
    {
        #region internals

        /// <summary>
        /// Default Constructor internals used 
        /// </summary>
        internal Pnt3dVerticalRule() { }
        #endregion
        #region Constructor
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="civilModel">The CivilModel.</param>
        /// <param name="targetPoint">The target point entity.</param>
        public Pnt3dVerticalRule(CivilModel civilModel, PointEntity3d targetPoint)
        : base(civilModel)
        {
            // The target point is registered under the target geometry tag, so TargetPoint is null
            // until this has run or the target is set some other way.
            SetTargetEntity(targetPoint);
        }

        /// <summary>
        /// Constructor without target point.
        /// </summary>
        /// <param name="civilModel">The CivilModel.</param>
        public Pnt3dVerticalRule(CivilModel civilModel)
        : base(civilModel)
        {
        }
        #endregion

        #region Tags
        private enum TargetTags
        {
            /// <summary>
            /// The Target point entry tag.
            /// </summary>
            TargetGeometry = 0,
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the typed target element.
        /// </summary>
        /// <value>
        /// The Point target.
        /// </value>
        public PointEntity3d TargetPoint { get { return TargetEntity as PointEntity3d; } }

        /// <summary>
        /// Gets the target geometric entity. It is also possible to return null.
        /// </summary>
        /// <value>
        /// The target geometric entity or null.
        /// </value>
        public override GeometricEntity TargetGeometricEntity { get { return TargetPoint; } }
        #endregion

        #region Methods
        /// <summary>
        /// Elevation hook; it changes nothing.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="elevation">Elevation reference to set</param>
        protected void SetElevation(IObjectTracker objectSpace, double elevation)
        { 
        }
        #endregion
        /// <summary>
        /// The root object for target element.
        /// </summary>
        protected override uint TargetEntityTag => (uint)TargetTags.TargetGeometry;
    }
}
