/*
 * Computes a 2D point where two construction elements intersect. ConstructionElementOne builds the
 * first element from EntryLinElem and ConstructionElementTwo builds the second from EntryRefPnt,
 * both through GetContructionElement. ConstructTarget intersects the two elements and reduces the
 * result to one point with CrossProductFromIntersection. When the first entry type is Station, the
 * station is kept as a constrained point on the plan linear element instead of as an entry plus a
 * reference, and ReferencedLinearElement and EntryLinElem read it back from that point. The
 * constructor registers every reference and entry before it seeds the cross-product state and
 * calls UpdateGeometry.
 */
using System.Security;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    public class Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule : BaseTwoConstraintsRule, ISnapMode
    {
        /// <summary>
        /// Created on first read of Log and named after the runtime type.
        /// </summary>
        private Bentley.Logging.ILogger m_logger;

        /// <summary>
        /// Ordinate type of the first entry. The value Station also changes how the first entry and
        /// the linear element are stored.
        /// </summary>
        private OptionEntry<OrdinateType> m_entryTypeLinElem = new OptionEntry<OrdinateType>(OrdinateType.Distance);

        /// <summary>
        /// Ordinate type of the second entry. GetContructionElement is also given the linear
        /// element, so Offset or Station types here measure against that element.
        /// </summary>
        private OptionEntry<OrdinateType> m_entryTypeRefPnt = new OptionEntry<OrdinateType>(OrdinateType.Distance);

        /// <summary>
        /// Stored and exposed through PositionTypeOption; ISnapMode.SnapMode does not read it.
        /// </summary>
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);

        #region ReferenceTag

        /// <summary>
        /// Cast to uint as keys for AddMandatoryReferenceEntity and GetReferenceEntity.
        /// </summary>
        private enum ReferenceTag
        {
            ReferencedLinearElement,
            ReferencedPoint,
        }

        #endregion ReferenceTag

        #region TargetTag

        private enum TargetTag
        {
            /// <summary>
            /// Id of the constrained point created in Station mode, used again by StationPoint and
            /// SetStation.
            /// </summary>
            ConstrainedPointOne = 10,
        }

        #endregion TargetTag

        #region EntryTags

        /// <summary>
        /// Cast to uint as keys for AddEntry and GetEntry; EntryLinElem is registered only outside
        /// Station mode.
        /// </summary>
        private enum EntryTags
        {
            EntryLinElem,
            EntryRefPnt,
            OriginRotation,
        }

        #endregion EntryTags

        /// <summary>
        /// Leaves the rule with no references or entries; used by Create.
        /// </summary>
        protected Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule()
        {
        }

        /// <summary>
        /// Returns an empty rule with no references, entries or geometry.
        /// </summary>
        internal static Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule Create()
        {
            return new Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule();
        }

        /// <summary>
        /// Registers references and entries by tag, stores the option entries, then computes the
        /// first target.
        /// </summary>
        public Pnt2dToOneLinElemOnePnt2dTwoConstraintsRule(
            CivilModel civilModel,
            /*ReferenceTag.ReferencedLinearElement*/LinearEntity referenceLinElem,
            /*ReferenceTag.ReferencedPoint*/PointEntity2d referencePoint,
            /*EntryTags.EntryLinElem*/BaseDoubleEntry entryLinElem,
            OptionEntry<OrdinateType> entryTypeLinElem,
            /*EntryTags.EntryRefPnt*/BaseDoubleEntry entryRefPnt,
            OptionEntry<OrdinateType> entryTypeRefPnt,
            /*EntryTags.OriginRotation*/AngleEntry originRotation,
            OptionEntry<SnapPositionType> positionType,
            PointEntry solutionPoint,
            PointEntity2d targetPoint,
            bool holdTarget,
            IConstrainedPointEntity2dFactory constrainedPointFactory
            )
            : base(civilModel, targetPoint, holdTarget)
        {
            // In Station mode no EntryLinElem entry or linear element reference is registered; a
            // constrained point at the entered station carries both instead.
            if (entryTypeLinElem.Value == OrdinateType.Station)
            {
                LinearEntity2d linElemExtern2d = referenceLinElem as LinearEntity2d;
                LinearEntity3d referenceLinElem3d = referenceLinElem as LinearEntity3d;
                // A 3D element is replaced by its active 2D parent in plan, so the station is
                // measured on plan geometry.
                if (referenceLinElem3d != null)
                    linElemExtern2d = referenceLinElem3d.ParentActiveLinearEntity2dInPlan;
                // If there is no plan element, no station point is created.
                if (linElemExtern2d != null)
                {
                    double stationValue = entryLinElem.Value;

                    // Offset 0 puts the point on the element itself, at the entered station.
                    LinearPoint linearPoint = linElemExtern2d.BaseGeometry.GetPointAtDistanceOffset(stationValue, 0);

                    // The point is created under the ConstrainedPointOne tag with this rule and
                    // the plan element, so its BaseElement is the 2D element even when a 3D one
                    // was passed.
                    constrainedPointFactory.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPointOne,
                                                                                        this,
                                                                                        linElemExtern2d, linearPoint);
                }
            }
            else
            {
                AddEntry((uint)EntryTags.EntryLinElem, entryLinElem);
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElement, referenceLinElem);
            }
            // Registered in both modes.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPoint, referencePoint);
            AddEntry((uint)EntryTags.EntryRefPnt, entryRefPnt);
            AddEntry((uint)EntryTags.OriginRotation, originRotation);
            m_entryTypeLinElem = entryTypeLinElem;
            m_entryTypeRefPnt = entryTypeRefPnt;
            m_positionType = positionType;

            // Seeds the state read by CrossProductFromIntersection from the solution point's
            // coordinates, before geometry is first computed.
            InitializeCrossProductValue(solutionPoint.PointElement.Coordinates, false);
            UpdateGeometry();
        }

        /// <summary>
        /// In Station mode this returns the station point's BaseElement, the plan 2D element, or
        /// null when there is no station point.
        /// </summary>
        public LinearEntity ReferencedLinearElement
        {
            get
            {
                if (m_entryTypeLinElem.Value == OrdinateType.Station)
                {
                    ConstrainedPointEntity2d cp = StationPoint;
                    if (cp != null)
                    {
                        return cp.BaseElement;
                    }
                    return null;
                }
                return GetReferenceEntity<LinearEntity>((uint)ReferenceTag.ReferencedLinearElement);
            }
        }

        public PointEntity2d ReferencedPoint
        {
            get
            {
                return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPoint);
            }
        }

        public OptionEntry<SnapPositionType> PositionTypeOption
        {
            get { return m_positionType; }
            set { m_positionType = value; }
        }

        /// <summary>
        /// In Station mode each call builds a new StationEntry from the station point's distance
        /// along; this gives Station-type construction from that distance.
        /// </summary>
        public BaseDoubleEntry EntryLinElem
        {
            get
            {
                if (m_entryTypeLinElem.Value == OrdinateType.Station)
                {
                    if (this.StationPoint == null)
                        return null;
                    return new StationEntry(this.StationPoint.DistanceAlong, ReferencedLinearElement);
                }
                return GetEntry((uint)EntryTags.EntryLinElem) as BaseDoubleEntry;
            }
        }

        public OptionEntry<OrdinateType> EntryTypeLinElem
        {
            get { return m_entryTypeLinElem; }
            set { m_entryTypeLinElem = value; }
        }

        public BaseDoubleEntry EntryRefPnt
        {
            get
            {
                return GetEntry((uint)EntryTags.EntryRefPnt) as BaseDoubleEntry;
            }
        }

        public AngleEntry OriginRotation
        {
            get
            {
                return GetEntry((uint)EntryTags.OriginRotation) as AngleEntry;
            }
        }

        public OptionEntry<OrdinateType> EntryTypeRefPnt
        {
            get { return m_entryTypeRefPnt; }
            set { m_entryTypeRefPnt = value; }
        }

        /// <summary>
        /// Moves the Station-mode constrained point to the given distance along its element.
        /// </summary>
        public void SetStation(double station)
        {
            UpdateConstrainedPoint((int)TargetTag.ConstrainedPointOne, station);
        }

        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Reads the constrained point registered under ConstrainedPointOne.
        /// </summary>
        private ConstrainedPointEntity2d StationPoint
        {
            get
            {
                return GetContrainedPoint((int)TargetTag.ConstrainedPointOne);
            }
        }

        // Return the construction element 1
        protected override LinearElement ConstructionElementOne()
        {
            // Uses the first entry and its type; in Station mode these are the StationEntry and
            // Station.
            return GetContructionElement(ReferencedPoint, ReferencedLinearElement, EntryLinElem, EntryTypeLinElem, OriginRotation);
        }

        // Return the construction element 2
        protected override LinearElement ConstructionElementTwo()
        {
            // Uses the same references and origin rotation as the first element, but the second
            // entry and its type.
            return GetContructionElement(ReferencedPoint, ReferencedLinearElement, EntryRefPnt, EntryTypeRefPnt, OriginRotation);
        }

        /// <summary>
        /// Needs at least one intersection, since it starts from the first one. Strict less-than
        /// keeps the earlier point on ties. Example: target (0,0) with intersections (3,4) and
        /// (1,1) gives XY distances 5 and about 1.41, so the result is (1,1).
        /// </summary>
        private DPoint3d GetClosestPoint(LinearIntersectionCollection interCollection, DPoint3d targetPoint)
        {
            DPoint3d result = interCollection[0].PointOn1.Coordinates;
            double distXY = targetPoint.DistanceXY(result);
            foreach (LinearIntersection linInter in interCollection)
            {
                DPoint3d currInter = linInter.PointOn1.Coordinates;
                if (targetPoint.DistanceXY(currInter) < distXY)
                {
                    distXY = targetPoint.DistanceXY(currInter);
                    result = currInter;
                }
            }
            return result;
        }

        protected override DPoint3d ConstructTarget()
        {
            // Returned unchanged when either construction element is null.
            DPoint3d target = Helper.UndefinedPoint;

            // Construction element 1
            LinearElement lin1 = ConstructionElementOne();

            // Construction element 2
            LinearElement lin2 = ConstructionElementTwo();

            // Return a point if both construction elements are non null
            if (lin1 == null || lin2 == null)
                return target;

            // Intersect construction elements to find the intersection point
            LinearIntersectionCollection interCollection = lin1.Intersect(lin2);

            // Keep the intersection look like the previous
            DPoint3d newTarget = CrossProductFromIntersection(interCollection);

            // In Station mode the station point's current distance along is set again after the
            // target is built.
            if (m_entryTypeLinElem.Value == OrdinateType.Station)
            {
                StationPoint.SetDistanceAlong(StationPoint.DistanceAlong);
            }

            return newTarget;
        }

        private LinearElement GetContructionElement(PointEntity2d referencePoint,
                                                    LinearEntity referenceElement,
                                                    BaseDoubleEntry entry,
                                                    OptionEntry<OrdinateType> entryType, AngleEntry originRotation)
        {
            LinearElement constructionElement = null;

            // A 3D reference is mapped to its active plan parent, as in the constructor.
            LinearEntity2d referenceElement2d = referenceElement as LinearEntity2d;
            LinearEntity3d referenceElement3d = referenceElement as LinearEntity3d;
            if (referenceElement3d != null)
                referenceElement2d = referenceElement3d.ParentActiveLinearEntity2dInPlan;

            // Distance and Direction need only the reference point. dX and dY also use the origin
            // rotation. Offset, Station, dOffset and dStation need a valid plan element. Any other
            // type leaves the element null.
            switch (entryType.Value)
            {
                case OrdinateType.Distance:
                    constructionElement = ConstraintElementConstructor.Distance(referencePoint.Coordinates, entry.Value);
                    break;
                case OrdinateType.Direction:
                    constructionElement = ConstraintElementConstructor.Direction(referencePoint.Coordinates, entry.Value);
                    break;
                case OrdinateType.dX:
                    constructionElement = ConstraintElementConstructor.dX(referencePoint.Coordinates, entry.Value, originRotation.Value);
                    break;
                case OrdinateType.dY:
                    constructionElement = ConstraintElementConstructor.dY(referencePoint.Coordinates, entry.Value, originRotation.Value);
                    break;
                case OrdinateType.Offset:
                    // The null check comes first, so a missing element short-circuits before State
                    // is read. State is read on the element as passed, not on its plan parent.
                    if (referenceElement2d != null && referenceElement.State == State.Valid)
                        constructionElement = ConstraintElementConstructor.Offset(referenceElement2d.BaseGeometry, entry.Value);
                    break;
                case OrdinateType.Station:
                    if (referenceElement2d != null && referenceElement.State == State.Valid)
                        constructionElement = ConstraintElementConstructor.Station(referenceElement2d.BaseGeometry, entry.Value);
                    break;
                case OrdinateType.dOffset:
                    if (referenceElement2d != null && referenceElement.State == State.Valid)
                        constructionElement = ConstraintElementConstructor.DeltaOffset(referenceElement2d.BaseGeometry,
                                                    referencePoint.Coordinates, entry.Value);
                    break;
                case OrdinateType.dStation:
                    if (referenceElement2d != null && referenceElement.State == State.Valid)
                        constructionElement = ConstraintElementConstructor.DeltaStation(referenceElement2d.BaseGeometry,
                                                    referencePoint.Coordinates, entry.Value);
                    break;

            }

            return constructionElement;
        }

        #region ISnapMode Members

        /// <summary>
        /// Always CivilAccudraw, whatever m_positionType holds.
        /// </summary>
        SnapPositionType ISnapMode.SnapMode
        {
            get { return SnapPositionType.CivilAccudraw; }
        }

        /// <summary>
        /// Null in Station mode when no station point exists.
        /// </summary>
        GeometricEntity ISnapMode.Reference1
        {
            get { return ReferencedLinearElement; }
        }

        GeometricEntity ISnapMode.Reference2
        {
            get { return ReferencedPoint; }
        }

        #endregion ISnapMode Members

        #region Verify and repair model

        /// <summary>
        /// Logs each missing reference or entry after the base checks. In Station mode a missing
        /// station point makes EntryLinElem null, which is reported as a missing EntryLinElem.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (ReferencedPoint == null)
            {
                report.AddLog(true, this, " : Missing ReferencedPoint.");
            }
            if (EntryRefPnt == null)
            {
                report.AddLog(true, this, " : Missing EntryRefPnt.");
            }
            if (EntryLinElem == null)
            {
                report.AddLog(true, this, " : Missing EntryLinElem.");
            }
            if (OriginRotation == null)
            {
                report.AddLog(true, this, " : Missing OriginRotation.");
            }
        }

        #endregion Verify and repair model
    }
}
