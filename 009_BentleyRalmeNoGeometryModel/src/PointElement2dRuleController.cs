/*
 * Holds a single data point entry for a PointElement2dRule and reports the two-dimensional space
 * the rule works in. The rule constructor takes that space from the rule's TargetTwoDSpace, while
 * Install sets it to the given plan space and stores the point factory. UpdateRule has no effect.
 * UpdateEntries discards the data point holder, creates a fresh one and marks it active.
 */
using System;
using System.Linq;
using Bentley.RalmeNo.Geometry.Services.GeometricConstraints;
using Bentley.RalmeNo.Geometry.Services.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.BusinessRules;
using Bentley.RalmeNo.Objects;

using Bentley.RalmeNo.GeometryModel;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// UI interaction controller for checking / updating point element 2d entries
    /// </summary>
    public class PointElement2dRuleController : GeometricRuleController<PointElement2dRule>
    {
        private PointEntryHolder m_dataPoint;

        /// <summary>
        /// The rule enums needed to update the rule
        /// </summary>
        public enum ElevationMode
        {
            None,
            Value,
            NamedTM,
            FromAlignment
        }

        public enum RotationMode
        {
            None,
            Value,
            Relative
        }

        /// <summary>
        /// Requires Install before use!
        /// </summary>
        public PointElement2dRuleController()
        {
            InitializeNullEntries();
        }

        /// <summary>
        /// Set contoller from an existing rule
        /// </summary>
        /// <param name="objectSpace">Object space in which model resides</param>
        public PointElement2dRuleController(IObjectTracker objectSpace, PointElement2dRule pointElement2dRule)
            : base(objectSpace, pointElement2dRule)
        {
            try
            {
                // The finally block guarantees the data point holder exists before
                // SetPassiveEntries dereferences it, even if reading the rule's space throws.
                m_geometricSpace = pointElement2dRule.TargetTwoDSpace;
            }
            finally
            {
                InitializeNullEntries();
            }
            SetPassiveEntries();
        }

        #region install interface

        /// <summary>
        /// Set either from the rule in the constructor or from the plan space in Install, and
        /// returned by GeometricSpace.
        /// </summary>
        private TwoDSpace m_geometricSpace;
        private IPointEntity2dFactory m_factory;

        public void Install(IObjectTracker objectSpace, CivilModel civilModel, PlanSpace planSpace, IPointEntity2dFactory factory)
        {
            InstallInternal(objectSpace, civilModel);
            m_factory = factory;
            m_geometricSpace = planSpace;
        }

        #endregion

        public PointEntryHolder DataPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_dataPoint, this);
                return m_dataPoint;
            }
        }

        public override void UpdateRule()
        {
        }

        #region initialize

        /// <summary>
        /// Create our internal data point entry if it is still undefined
        /// </summary>
        private void InitializeNullEntries()
        {
            PointEntryHolder.CreateIfUndefined(ref m_dataPoint, this);
        }

        private void NullEntries()
        {
            m_dataPoint = null;
        }

        private void SetPassiveEntries()
        {
            // Both callers run InitializeNullEntries first, so m_dataPoint is never null here.
            m_dataPoint.IsPassive = false;
        }

        #endregion

        #region UpdateEntries Override

        protected override void UpdateEntries()
        {
            try
            {
                // Each call replaces the holder with a new one, so the previous data point entry
                // is not carried over.
                NullEntries();
            }
            finally
            {
                InitializeNullEntries(); // This contoller
            }

            SetPassiveEntries();
        }

        #endregion

        public override GeometricSpace GeometricSpace
        {
            get
            {
                return m_geometricSpace;
            }
        }
    }
}
