using System;
using System.Linq;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.CadSystem.Interfaces;

using Bentley.Logging;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Class represents rule that generates 2d point geometry given a station specified in Entry and an 
    /// offset (in 2d) from a 2d reference line.
    /// </summary>
    public class Pnt2dToOneLinElemTwoConstraintsRule : BaseTwoConstraintsRule, ISnapMode
    {
        /// <summary>
        /// Created on first use by the Log property so that a rule built by deserialization also
        /// gets a logger.
        /// </summary>
        private ILogger m_logger;

        /// <summary>
        /// May be null after deserialization; the ConstrainedPointEntity2dFactory property then
        /// takes it from the target's TwoDSpace.
        /// </summary>
        private IConstrainedPointEntity2dFactory m_constrainedPointEntity2dFactory;
        enum TargetTag
        {
            /// <summary>
            /// The value 10 is also passed literally to CreateConstrainedPointEntity2d, so the
            /// station point can be read back through this tag; change both together.
            /// </summary>
            StationPoint = 10,
        }
        private enum ReferenceTag
        {
            ReferencedLinearElement,
        }
        private enum EntryTags
        {
            OffsetEntry,
            DistanceAlongEntry,
        }
        /// <summary>
        /// Defaults hold until the public constructor overwrites them; a deserialized rule keeps
        /// Distance unless they are restored.
        /// </summary>
        private OptionEntry<OrdinateType> m_entryType1 = new OptionEntry<OrdinateType>(OrdinateType.Distance);
        private OptionEntry<OrdinateType> m_entryType2 = new OptionEntry<OrdinateType>(OrdinateType.Distance);
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);

        /// <remarks>
        /// Protected constructor. Needed for deserialization.
        /// </remarks>
        protected Pnt2dToOneLinElemTwoConstraintsRule()
        {
        }

        internal static Pnt2dToOneLinElemTwoConstraintsRule Create()
        {
            return new Pnt2dToOneLinElemTwoConstraintsRule();
        }

        /// <summary>
        /// Construct Pnt2dToOneLinElemTwoConstraintsRule 
        /// </summary>
        /// <param name="referenceLinElem">reference LinearElement</param>
        /// <param name="entry1">first entry</param>
        /// <param name="entry2">second entry</param>
        /// <param name="targetPoint">target point</param>
        /// <param name="holdTarget">whether the target exists before</param>
        public Pnt2dToOneLinElemTwoConstraintsRule(RalmeNo.Model.CivilModel civilModel, LinearEntity referenceLinElem, SignedDistanceEntry entry1, OptionEntry<OrdinateType> entryType1,
            SignedDistanceEntry entry2, OptionEntry<OrdinateType> entryType2, OptionEntry<SnapPositionType> positionType, PointEntity2d targetPoint, bool holdTarget,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, targetPoint, holdTarget)
        {
            // Stored before any branch below, because the ConstrainedPointEntity2dFactory property
            // only falls back to the TargetTwoDSpace when this field is null.
            m_constrainedPointEntity2dFactory = constrainedPointEntity2dFactory;

            // The first entry is the station when its type is Station; otherwise the second
            // entry is the station and the first one is the offset.
            SignedDistanceEntry stationEntry;
            if (entryType1.Value == OrdinateType.Station)
            {
                stationEntry = entry1;
                AddEntry((uint)EntryTags.OffsetEntry, entry2);
            }
            else
            {
                stationEntry = entry2;
                AddEntry((uint)EntryTags.OffsetEntry, entry1);
            }

            // A station with no driving rule is a fixed value, so it becomes a constrained point
            // on the plan line; a driven station is kept as an entry plus a reference to the line.
            if (stationEntry.Parameter.Rule == null)
            {
                LinearEntity2d referenceLine = referenceLinElem as LinearEntity2d;
                LinearEntity3d referenceLine3d = referenceLinElem as LinearEntity3d;
                // A 3D element is replaced by its active 2D plan parent, so distances are always
                // measured in plan.
                if (referenceLine3d != null)
                    referenceLine = referenceLine3d.ParentActiveLinearEntity2dInPlan;
                // If no 2D plan line can be found, the station is kept as an entry plus a
                // reference to the line instead.
                if (referenceLine != null)
                {
                    // Zero offset puts the station point on the line itself; the real offset is
                    // applied only in ConstructTarget.
                    LinearPoint referenceLinearPoint = referenceLine.BaseGeometry.GetPointAtDistanceOffset(stationEntry.Value, 0.0);

                    ConstrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(10, this, referenceLine, referenceLinearPoint);
                }
                else
                {
                    AddEntry((uint)EntryTags.DistanceAlongEntry, stationEntry);
                    AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem, false);
                }
            }
            else
            {
                AddEntry((uint)EntryTags.DistanceAlongEntry, stationEntry);

                // The reference is not mandatory, because the line can also be reached through the
                // station point's BaseElement.
                AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem, false);
            }

            m_entryType1 = entryType1;
            m_entryType2 = entryType2;
            m_positionType = positionType;

            // Runs after the station and offset are registered, because ConstructTarget reads
            // both.
            UpdateGeometry();
        }

        /// <summary>
        /// Attribute StationPoint
        /// </summary>
        public ConstrainedPointEntity2d StationPoint
        {
            get { return GetContrainedPoint((int)TargetTag.StationPoint); }
        }
        /// <summary>
        /// Attribute ReferenceLinearElement
        /// </summary>
        public LinearEntity/*2d/3d*/ ReferenceLinearElement
        {
            get
            {
                // Exactly one of two places holds the line: the reference entity when the station
                // is driven, or the station point's base element when it is fixed.
                LinearEntity linearElement = GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedLinearElement);
                if (linearElement == null)
                {
                    ConstrainedPointEntity2d constrainedPoint = this.StationPoint;
                    if (constrainedPoint != null)
                        linearElement = constrainedPoint.BaseElement;
                }
                return linearElement;
            }
        }
        /// <summary>
        /// Attribute PositionTypeOption
        /// </summary>
        public OptionEntry<SnapPositionType> PositionTypeOption
        {
            get { return m_positionType; }
            set { m_positionType = value; }
        }

        public OptionEntry<OrdinateType> EntryType1
        {
            get { return m_entryType1; }
            set { m_entryType1 = value; }
        }
        public OptionEntry<OrdinateType> EntryType2
        {
            get { return m_entryType2; }
            set { m_entryType2 = value; }
        }

        /// <summary>
        /// Attribute Station
        /// </summary>
        public DistanceAlongEntry Station
        {
            get
            {
                // When a station point exists it takes priority over any stored entry; the 4 is
                // passed to CreateForUI as given.
                if (StationPoint != null)
                    return DistanceAlongEntry.CreateForUI(StationPoint.DistanceAlong, 4);
                return GetEntry((uint)EntryTags.DistanceAlongEntry) as DistanceAlongEntry;
            }
        }

        private DistanceAlongEntry CalculatedStation
        {
            get
            {
                return Station;
            }
        }
        /// <summary>
        /// Attribute Offset
        /// </summary>
        public SignedDistanceEntry Offset
        {
            get { return GetEntry((uint)EntryTags.OffsetEntry) as SignedDistanceEntry; }
        }
        /// <summary>
        /// Sets the value to which the Station entry is to be snaped by the accudraw.
        /// The snap value is solely for accudraw, and will not modify the design
        /// geometry.
        /// </summary>
        /// <param name="station"></param>
        public void SetStation(double station)
        {
            // With a station point present only its distance changes; otherwise the driven entry
            // and line reference are removed and swapped for a constrained point at the new
            // station.
            if (StationPoint != null)
            {
                UpdateConstrainedPoint((int)TargetTag.StationPoint, station);
            }
            else
            {
                // Captured before the entry is removed, because Station reads that same entry.
                DistanceAlongEntry oldStationEntry = Station;
                LinearEntity2d referenceLine = ReferenceLinearElement as LinearEntity2d;
                LinearEntity3d referenceLine3d = ReferenceLinearElement as LinearEntity3d;
                if (referenceLine3d != null)
                    referenceLine = referenceLine3d.ParentActiveLinearEntity2dInPlan;
                if (referenceLine != null)
                {
                    // Removal happens only when a plan line was found, so a failed lookup leaves
                    // the old driven station in place.
                    RemoveEntry((uint)EntryTags.DistanceAlongEntry, oldStationEntry);
                    RemoveReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLine);

                    LinearPoint referenceLinearPoint = referenceLine.BaseGeometry.GetPointAtDistanceOffset(station, 0.0);

                    ConstrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(10, this, referenceLine, referenceLinearPoint);
                }
            }
        }

        /// <summary>
        /// Sets the value to which the Station entry is to be snaped by the accudraw.
        /// The snap value is solely for accudraw, and will not modify the design
        /// geometry.
        /// </summary>
        /// <param name="stationEntry"></param>
        public void SetStationEntry(DistanceAlongEntry stationEntry)
        {
            // A station with no driving rule goes through SetStation and becomes a constrained
            // point.
            if (stationEntry.Parameter.Rule == null)
            {
                SetStation(stationEntry.Value);
            }
            else
            {
                // A driven station replaces the constrained point only when one exists; if there
                // is none, the call changes nothing.
                if (StationPoint != null)
                {
                    // The line and the point are read before removal, because once the point is
                    // gone ReferenceLinearElement can no longer find the line through it.
                    LinearEntity tempReferenceLinearElement = ReferenceLinearElement;
                    ConstrainedPointEntity2d tempStationPoint = StationPoint;
                    RemoveConstrainedPointByTag((int)TargetTag.StationPoint);

                    AddEntry((uint)EntryTags.DistanceAlongEntry, stationEntry);
                    AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, tempReferenceLinearElement, false);
                }
            }
        }

        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                    m_logger = ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());

                return m_logger;
            }
        }

        private IConstrainedPointEntity2dFactory ConstrainedPointEntity2dFactory
        {
            get
            {
                if (m_constrainedPointEntity2dFactory == null)
                    m_constrainedPointEntity2dFactory = this.TargetTwoDSpace.GetConstrainedPointEntity2dFactory();

                return m_constrainedPointEntity2dFactory;
            }
        }

        #region IBasePointEntity2dRule Members
        /// <summary>
        /// Calculates coordinates of the target position.
        /// </summary>
        /// <returns>coordinates of the target position</returns>
        protected override DPoint3d ConstructTarget()
        {
            // Throws if no reference line is found, because ReferenceLinearElement is then null.
            if (ReferenceLinearElement.State != State.Valid)
                return Helper.UndefinedPoint;

            double station = CalculatedStation.Value;
            LinearPoint targetLinearPoint = null;
            LinearEntity2d referenceLine = ReferenceLinearElement as LinearEntity2d;
            LinearEntity3d referenceLine3d = ReferenceLinearElement as LinearEntity3d;
            if (referenceLine3d != null)
                referenceLine = referenceLine3d.ParentActiveLinearEntity2dInPlan;
            // A line with no 2D plan parent falls back to the element's own PlanGeometry below.
            if (referenceLine != null)
            {
                // Element is open
                // Extends element to alow target point to be projected onto extended element if target
                // station is greater than length of associated element.
                if (!referenceLine.BaseGeometry.IsClosed)
                {
                    // The element is extended so that stations past its end still give a point.
                    // The station is measured from the original start, projected onto the extended
                    // element. For example, if the start lies at 50 on the extension, station 20
                    // is evaluated at 70.
                    LinearElement tempGeomElement = Helpers.ExtendElement(referenceLine.BaseGeometry);
                    double distanceAlong = tempGeomElement.ProjectPointOnPerpendicular(referenceLine.PlanGeometry.StartPoint.Coordinates).DistanceAlong;
                    targetLinearPoint = tempGeomElement.GetPointAtDistanceOffset(distanceAlong + station, Offset.Value);
                }
                else
                    targetLinearPoint = referenceLine.BaseGeometry.GetPointAtDistanceOffset(station, Offset.Value);
            }
            else
            {
                targetLinearPoint = ReferenceLinearElement.PlanGeometry.GetPointAtDistanceOffset(station, Offset.Value);
            }

            DPoint3d returnPoint = DPoint3d.Zero;
            // A point beyond the geometry is returned at its extension location, not clamped to
            // the end.
            if (targetLinearPoint.IsOnExtension)
                returnPoint = targetLinearPoint.PointOnExtension;
            else
                returnPoint = targetLinearPoint.Coordinates;

            // Keeps the constrained station point in step with the station used for the target.
            if (this.StationPoint != null)
            {
                StationPoint.SetDistanceAlong(CalculatedStation.Value);
            }

            return returnPoint;
        }

        protected override LinearElement ConstructionElementOne()
        {
            LinearEntity2d dependedLinearEntity2d = ReferenceLinearElement as LinearEntity2d;
            LinearEntity3d dependedLinearEntity3d = ReferenceLinearElement as LinearEntity3d;
            if (dependedLinearEntity3d != null)
                dependedLinearEntity2d = dependedLinearEntity3d.ParentActiveLinearEntity2dInPlan;
            if (dependedLinearEntity2d != null)
                return dependedLinearEntity2d.BaseGeometry;

            return null;
        }

        protected override LinearElement ConstructionElementTwo()
        {
            return null;
        }
        #endregion

        #region ISnapMode Members
        /// <summary>
        /// Property SnapModeAccudraw
        /// </summary>
        SnapPositionType ISnapMode.SnapMode
        {
            // Always CivilAccudraw, whatever PositionTypeOption holds.
            get { return SnapPositionType.CivilAccudraw; }
        }
        /// <summary>
        /// Property Reference1
        /// </summary>
        GeometricEntity ISnapMode.Reference1
        {
            get { return ReferenceLinearElement; }
        }
        /// <summary>
        /// Property Reference2
        /// </summary>
        GeometricEntity ISnapMode.Reference2
        {
            get { return null; }
        }
        #endregion

        /// <summary>
        /// Rule specific instance intergrity checking
        /// </summary>
        /// <param name="report"> Model instance in the scope of Error Checking.
        ///        Implementor can call AddLog to add more logs to the report.</param>        
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The checks below report each missing input separately, so more than one can be
            // logged at once.
            base.CheckIntegrity(report);

            if (ReferenceLinearElement == null)
                report.AddLog(true, this, " : Missing ReferenceLinearElement.");
            if (this.Station == null)
                report.AddLog(true, this, " : Missing Station.");
            if (this.Offset == null)
                report.AddLog(true, this, " : Missing Offset.");

        }
    }
}
