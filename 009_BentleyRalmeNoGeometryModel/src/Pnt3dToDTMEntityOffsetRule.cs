using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Formatting.DialogFormatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem.Logging;

using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Pnt3dToDTMEntityOffsetRule
    /// 3D Point which take it Z value from a Referenced DTM then offset by the DistanceEntry
    /// </summary>
    public class Pnt3dToDTMEntityOffsetRule : Pnt3dVerticalRule
    {
        private ILogger m_logger;

        #region internals

        /// <summary>
        /// Internal Create
        /// </summary>
        /// <returns>Pnt3dToDTMEntityOffsetRule</returns>
        internal static new Pnt3dToDTMEntityOffsetRule Create()
        {
            return new Pnt3dToDTMEntityOffsetRule();
        }

        /// <summary>
        /// Default Constructor.
        /// </summary>
        protected Pnt3dToDTMEntityOffsetRule() { }
        #endregion

        #region Constructors
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="civilModel">The CivilModel.</param>
        /// <param name="referenceDTMEntity">Reference DTM Entity</param>
        /// <param name="targetPoint">The target point entity.</param>
        /// <param name="offset">Specifies the  offset</param>
        public Pnt3dToDTMEntityOffsetRule(CivilModel civilModel, DTMEntity referenceDTMEntity, PointEntity3d targetPoint, DistanceEntry offset)
        : base(civilModel, targetPoint)
        {
            // The terrain is a mandatory reference, so the rule is tied to it and is re-evaluated
            // when that entity changes.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedDTMEntity, referenceDTMEntity);
            AddEntry((uint)EntryTag.Offset, offset);
        }
        #endregion

        #region Tags
        private enum ReferenceTag
        {
            /// <summary>
            /// The referenced DTM as a manageable as a DTMEntity
            /// </summary>
            ReferencedDTMEntity,

            /// <summary>
            /// The referenced point entity.
            /// </summary>
            ReferencedPointEntity,
        }

        /// <summary>
        /// Rule entries tags.
        /// </summary>
        public enum EntryTag
        {
            /// <summary>
            /// Offset entry tag
            /// </summary>
            Offset,
        }
        #endregion

        #region Entries
        /// <summary>
        /// Gets the  offset entry.
        /// </summary>
        /// <value>
        /// The  offset.
        /// </value>
        public DistanceEntry Offset { get { return (DistanceEntry)GetEntry((uint)EntryTag.Offset); } }
        #endregion

        #region Properties

        /// <summary>
        /// Referenced DTMEntity
        /// </summary>
        /// <value>
        /// DTMEntityReference.
        /// </value>
        public DTMEntity DTMEntityReference
        {
            get { return GetReferenceEntity<DTMEntity>((uint)ReferenceTag.ReferencedDTMEntity); }
        }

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
                // The logger is created on first use, so rules that never log never create one.
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                return m_logger;
            }
        }
        #endregion

        #region Overrides
        /// <summary>
        /// Perform the actual target evaluation.
        /// </summary>
        /// <param name="objectSpace">A local object space for processing (can be null).</param>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // The computed height goes through the base elevation hook, which as shown here leaves
            // the point unchanged.
            SetElevation(objectSpace, ConstructTarget());
        }

        #region Evaluate related
        /// <summary>
        /// Construct the point thanks to data
        /// reference.
        /// </summary>
        /// <returns>
        /// Z value
        /// </returns>
        private double ConstructTarget()
        {
            if (DTMEntityReference.DTM != null)
            {
                // Heights come from draping the target's own coordinates onto the terrain, so the
                // draped Z plus the offset gives the result; a terrain Z of 102.5 with an offset
                // of 1.5 yields 104.0.
                Bentley.GeometryNET.DPoint3d z = DTMEntityReference.DTM.DrapePoint(TargetPoint.Coordinates).Coordinates;
                return z.Z + Offset.Value;

            }
            // With no terrain loaded the result is 0.0 and the offset is not added, so a zero
            // elevation can mean either a missing terrain or a real height of zero.
            return 0.0;
        }
        #endregion

        /// <summary>
        /// The CheckIntegrity evaluation.
        /// </summary>
        /// <param name="report">Report of model integrity state.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {

        }
        #endregion

    }
}
