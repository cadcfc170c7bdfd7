using System.Collections.Generic;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Formatting.DialogFormatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// PointElement2dRule class:
    /// a point 2d rule driven by a data point entry
    /// </summary>
    public class PointElement2dRule : BasePointEntity2dRule
    {
        private ILogger m_logger;

        #region internals
        /// <summary>
        /// Internal default constructor
        /// </summary>
        internal PointElement2dRule() { }
        #endregion
        #region Constructor
        /// <summary>
        /// Default Constructor
        /// </summary>
        /// <param name="civilModel">: The CivilModel</param>
        /// <param name="dataPoint">Specifies the point entry</param>
        /// <param name="factory">The geometry factory</param>


        public PointElement2dRule(CivilModel civilModel, PointEntry dataPoint, IPointEntity2dFactory factory)
        : base(civilModel)
        {
            // A shallow copy is stored so that later edits to the caller's entry object do not
            // reach the rule directly.
            AddEntry((uint)EntryTag.DataPoint, dataPoint.ShallowCopy());
            // Geometry is created only after the data point entry exists, because construction
            // reads it.
            CreateGeometry(factory);
        }
        #endregion
        #region Entry Tags
        private enum EntryTag
        {
            /// <summary>
            /// The data point entry tag.
            /// </summary>
            DataPoint = 13,

        }
        #endregion

        #region Centries
        /// <summary>
        /// Gets the data point.
        /// </summary>
        /// <value>
        /// The data point.
        /// </value>
        public virtual PointEntry DataPoint
        {
            get { return GetEntry((uint)EntryTag.DataPoint) as PointEntry; }
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the logger.
        /// </summary>
        /// <value>
        /// The logger.
        /// </value>
        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                return m_logger;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Set the data point
        /// </summary>
        /// <param name="dataPoint"> Data point</param>
        public void SetDataPoint(PointEntry dataPoint)
        {
            // The first call adds the entry; later calls replace it only when the given instance
            // differs from the stored one, so passing the stored entry back does nothing.
            if (GetEntry((uint)EntryTag.DataPoint) == null)
                AddEntry((uint)EntryTag.DataPoint, dataPoint.ShallowCopy());
            else if (DataPoint != dataPoint)
                ReplaceEntry((uint)EntryTag.DataPoint, DataPoint, dataPoint.ShallowCopy());
        }
        #endregion
        #region Overrides
        #region Update

        /// <summary>
		/// Construct the target point: always the zero point
		/// </summary>
		/// <returns> the point</returns>
		protected override DPoint3d ConstructTarget()
        {
            // The target is always the origin and does not depend on DataPoint.
            return DPoint3d.Zero;
        }

        /// <summary>
        /// A post evaluation step (can be used to alter target changes.
        /// </summary>
        /// <param name="objectSpace">The active object tracker.</param>
        /// <param name="changeEvents">A list of change events that occurred during this model evaluation.</param>
        protected override void OnPostEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            // Without an object tracker there is nothing to persist, so post evaluation returns
            // early.
            if (objectSpace == null)
                return;

            State state = TargetPointEntity2d.State;
        }
        #endregion

        #region CheckIntegrity
        /// <summary>
        /// The CheckIntegrity evaluation.
        /// </summary>
        /// <param name="report">Report of model integrity state.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // A missing data point is reported as an error rather than being rebuilt.
            if (DataPoint == null)
                report.AddLog(true, this, " : Missing DataPoint.");
        }
        #endregion
        #endregion
    }
}
