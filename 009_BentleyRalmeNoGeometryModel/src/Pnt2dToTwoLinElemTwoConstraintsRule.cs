using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.Logging;
using System.Collections.Generic;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Pnt2dToTwoLinElemTwoConstraintsRule.
    /// </summary>
    public class Pnt2dToTwoLinElemTwoConstraintsRule : BaseTwoConstraintsRule, ISnapMode
    {
        /// <summary>
        /// Entry Tags.
        /// </summary>
        private enum EntryTags
        {
            /// <summary>
            /// Entry1.
            /// </summary>
            Entry1 = 0,

            /// <summary>
            /// Entry2.
            /// </summary>
            Entry2 = 1,

            /// <summary>
            /// Solution Point.
            /// </summary>
            SolutionPoint = 2
        };

        /// <summary>
        /// Reference Tag.
        /// </summary>
        private enum ReferenceTag
        {
            /// <summary>
            /// Referenced Linear Element One.
            /// </summary>
            ReferencedLinearElementOne = 0,

            /// <summary>
            /// Referenced Linear Element Two.
            /// </summary>
            ReferencedLinearElementTwo = 1
        };

        /// <summary>
        /// Target tag for Linear Element constrained dynamically by Offset or Station.
        /// </summary>
        private enum TargetTag
        {
            /// <summary>
            /// First Constrained Point for station.
            /// </summary>
            ConstrainedPointOne = 10,
            /// <summary>
            /// Second Constraint Point for Station.
            /// </summary>
            ConstrainedPointTwo = 11,
        }

        private Bentley.Logging.ILogger m_logger = null;
        private OptionEntry<OrdinateType> m_entryType1 = new OptionEntry<OrdinateType>(OrdinateType.Distance);
        private OptionEntry<OrdinateType> m_entryType2 = new OptionEntry<OrdinateType>(OrdinateType.Distance);
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);

        /// <summary>
        /// Protected default constructor, to create Pnt2dToTwoLinElemTwoConstraintsRule instance.
        /// </summary>
        protected Pnt2dToTwoLinElemTwoConstraintsRule()
            : base()
        {
        }

        /// <summary>
        /// Create Pnt2dToTwoLinElemTwoConstraintsRule instance.
        /// </summary>
        /// <returns>The new created Pnt2dToTwoLinElemTwoConstraintsRule instance.</returns>
        internal static Pnt2dToTwoLinElemTwoConstraintsRule Create()
        {
            return new Pnt2dToTwoLinElemTwoConstraintsRule();
        }

        /// <summary>
        /// Construct a new Pnt2dToTwoLinElemTwoConstraintsRule instance.
        /// Z coordinate of solutionPoint is preserved. (geometry inclusion rule will determine if it is 2d or 3d rule).
        /// </summary>
        /// <param name="civilModel">Civil Model.</param>
        /// <param name="referenceLinElemOne">The Linear Element First.</param>
        /// <param name="referenceLinElemTwo">The Linear Element Second.</param>
        /// <param name="entry1">Entry 1 Object.</param>
        /// <param name="entryType1">Entry1 observed by this rule, Offset or Station.</param>
        /// <param name="entry2">Entry 2 Object</param>
        /// <param name="entryType2">Entry 2 observed by this rule Offset or Station.</param>
        /// <param name="solutionPoint">Point as solution.</param>
        /// <param name="positionType">Position entry.</param>
        /// <param name="targetPoint">The target point.</param>
        /// <param name="holdTarget">To hold target static.</param>
        /// <param name="constrainedPointEntity2dFactory">Factory object to create contrained point.</param>
        public Pnt2dToTwoLinElemTwoConstraintsRule(CivilModel civilModel, LinearEntity referenceLinElemOne, LinearEntity referenceLinElemTwo, BaseDoubleEntry entry1, OptionEntry<OrdinateType> entryType1, BaseDoubleEntry entry2, OptionEntry<OrdinateType> entryType2, OptionEntry<SnapPositionType> positionType, PointEntry solutionPoint, PointEntity2d targetPoint, bool holdTarget, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
        : base(civilModel, targetPoint, holdTarget)
        {
            // A station entry is not stored as an entry or a mandatory reference; it becomes a
            // constrained point on the plan element, so the station follows that point rather than
            // a separate value.
            if (entryType1.Value == OrdinateType.Station)
            {
                // A 3d element is replaced by its active plan parent, because stations and offsets
                // here are measured in plan.
                LinearEntity2d linearElement = referenceLinElemOne as LinearEntity2d;
                LinearEntity3d linearElement3d = referenceLinElemOne as LinearEntity3d;
                if (linearElement3d != null)
                {
                    linearElement = linearElement3d.ParentActiveLinearEntity2dInPlan;
                }

                // If neither a 2d element nor a plan parent is found, no constrained point is
                // created and the station has no effect.
                if (linearElement != null)
                {
                    double station = entry1.Value;
                    // Offset zero puts the constrained point on the alignment itself, at the given
                    // station.
                    LinearPoint linearPoint = linearElement.BaseGeometry.GetPointAtDistanceOffset(station, 0);

                    constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPointOne, this, linearElement, linearPoint);
                }
            }
            else
            {
                // Offset entries keep the element as a mandatory reference, so a missing element
                // is reported, unlike the station case.
                this.AddEntry((uint)EntryTags.Entry1, entry1);
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElementOne, referenceLinElemOne);
            }

            // Same handling as for the first entry, but tagged as the second constrained point so
            // the two stations stay apart.
            if (entryType2.Value == OrdinateType.Station)
            {
                LinearEntity2d linearElement = referenceLinElemTwo as LinearEntity2d;
                LinearEntity3d linearElement3d = referenceLinElemTwo as LinearEntity3d;
                if (linearElement3d != null)
                {
                    linearElement = linearElement3d.ParentActiveLinearEntity2dInPlan;
                }

                if (linearElement != null)
                {
                    double station = entry2.Value;
                    LinearPoint linearPoint = linearElement.BaseGeometry.GetPointAtDistanceOffset(station, 0);

                    constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPointTwo, this, linearElement, linearPoint);
                }
            }
            else
            {
                this.AddEntry((uint)EntryTags.Entry2, entry2);
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearElementTwo, referenceLinElemTwo);
            }

            // The solution point is added after both constraints, and its Z value is kept as
            // given; only X and Y are recomputed.
            this.AddEntry((uint)EntryTags.SolutionPoint, solutionPoint);

            // The entry types must be stored before UpdateGeometry, because Value1, Value2 and the
            // construction elements branch on them.
            m_entryType1 = entryType1;
            m_entryType2 = entryType2;
            m_positionType = positionType;

            // Seeds the value used to choose among several intersections with the current
            // solution, so a recompute keeps the nearest branch.
            InitializeCrossProductValue(solutionPoint.PointElement.Coordinates, false);

            this.UpdateGeometry();
        }

        /// <summary>
        /// Get linear element one.
        /// </summary>
        public LinearEntity2d ReferenceLinearElementOne
        {
            get
            {
                // In station mode the element comes from the constrained point, not from a
                // reference; null if that point was never created.
                if (m_entryType1.Value == OrdinateType.Station)
                {
                    ConstrainedPointEntity2d contrainedPoint = StationPointOne;
                    if (contrainedPoint != null)
                        return contrainedPoint.BaseElement;
                    else
                        return null;
                }
                else
                {
                    // As a LinearEntity2d, this returns null when the stored reference is a 3d
                    // element.
                    return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedLinearElementOne);
                }
            }
        }

        /// <summary>
        /// Get linear element two.
        /// </summary>
        public LinearEntity2d ReferenceLinearElementTwo
        {
            get
            {
                if (m_entryType2.Value == OrdinateType.Station)
                {
                    ConstrainedPointEntity2d contrainedPoint = StationPointTwo;
                    if (contrainedPoint != null)
                        return contrainedPoint.BaseElement;
                    else
                        return null;
                }
                else
                {
                    return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedLinearElementTwo);
                }
            }
        }

        /// <summary>
        /// Gets or sets snap type.
        /// </summary>
        public OptionEntry<SnapPositionType> PositionTypeOption
        {
            get { return m_positionType; }
            set
            {
                m_positionType = value;
            }
        }

        /// <summary>
        /// Get the Entry value observed by this rule.
        /// </summary>
        public BaseDoubleEntry Entry1
        {
            get
            {
                if (m_entryType1.Value == OrdinateType.Station)
                {
                    // Builds a new StationEntry on every call from the constrained point, so
                    // changing the returned entry does not move the point; this also fails when
                    // StationPointOne is null.
                    return new StationEntry(StationPointOne.DistanceAlong, ReferenceLinearElementOne);
                }
                else
                    return GetEntry((uint)EntryTags.Entry1) as BaseDoubleEntry;
            }
        }

        /// <summary>
        /// Gets or sets first entry type.
        /// </summary>
        public OptionEntry<OrdinateType> EntryType1
        {
            get { return m_entryType1; }
            set
            {
                m_entryType1 = value;
            }
        }

        /// <summary>
        /// Get the Entry value observed by this rule.
        /// </summary>
        public BaseDoubleEntry Entry2
        {
            get
            {
                if (m_entryType2.Value == OrdinateType.Station)
                {
                    // Same as Entry1: a fresh entry each call, and it fails if the second
                    // constrained point is missing.
                    return new StationEntry(StationPointTwo.DistanceAlong, ReferenceLinearElementTwo);
                }
                else
                    return GetEntry((uint)EntryTags.Entry2) as BaseDoubleEntry;
            }
        }

        /// <summary>
        /// Gets or sets second entry type.
        /// </summary>
        public OptionEntry<OrdinateType> EntryType2
        {
            get { return m_entryType2; }
            set
            {
                m_entryType2 = value;
            }
        }

        /// <summary>
        /// Check if this rule has station.
        /// </summary>
        public bool HasStation
        {
            get
            {
                // True when either slot is a station; both slots may be stations at once.
                return (EntryType1.Value == OrdinateType.Station) || (EntryType2.Value == OrdinateType.Station);
            }
        }

        /// <summary>
        /// Check if this rule has offset.
        /// </summary>
        public bool HasOffset
        {
            get
            {
                return (EntryType1.Value == OrdinateType.Offset) || (EntryType2.Value == OrdinateType.Offset);
            }
        }

        /// <summary>
        /// Get solution point.
        /// </summary>
        private PointEntry SolutionPoint
        {
            get { return GetEntry((uint)EntryTags.SolutionPoint) as PointEntry; }
        }

        /// <summary>
        /// Gets the referenced geometric entities of the base rule.
        /// </summary>
        private IEnumerable<GeometricEntity> GetBaseReferencedGeometricEntities()
        {
            return base.GetReferencedGeometricEntities();
        }

        /// <inheritdoc/>
        protected override IEnumerable<GeometricEntity> GetReferencedGeometricEntities()
        {
            // The solution point is left out of the referenced entities, because it is the output
            // of this rule and must not be counted as one of its inputs.
            foreach (GeometricEntity geometricEntity in GetBaseReferencedGeometricEntities())
            {
                if (geometricEntity != SolutionPoint.PointElement)
                {
                    yield return geometricEntity;
                }

            }
        }

        /// <inheritdoc/>
        public override bool IsReferencedEntityConstant(Entity entity)
        {
            // The solution point is treated as constant, since this rule is the one that writes
            // it.
            if (entity == SolutionPoint.PointElement)
                return true;

            return base.IsReferencedEntityConstant(entity);
        }

        /// <summary>
        /// Logger.
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    // The logger is created on first use and named after the runtime type.
                    m_logger = ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Gets the station point one.
        /// </summary>
        /// <value>Station point one.</value>
        private ConstrainedPointEntity2d StationPointOne
        {
            get
            {
                return GetContrainedPoint((int)TargetTag.ConstrainedPointOne);
            }
        }

        /// <summary>
        /// Gets the station point two.
        /// </summary>
        /// <value>Station point two.</value>
        private ConstrainedPointEntity2d StationPointTwo
        {
            get
            {
                return GetContrainedPoint((int)TargetTag.ConstrainedPointTwo);
            }
        }

        /// <summary>
        /// Sets the station one.
        /// </summary>
        /// <param name="station">Station value</param>
        public void SetStationOne(double station)
        {
            // Moves the first constrained point along its element; the next geometry update reads
            // the new distance through Value1.
            UpdateConstrainedPoint((int)TargetTag.ConstrainedPointOne, station);
        }

        /// <summary>
        /// Sets the station two.
        /// </summary>
        /// <param name="station">Station value</param>
        public void SetStationTwo(double station)
        {
            UpdateConstrainedPoint((int)TargetTag.ConstrainedPointTwo, station);
        }

        /// <summary>
        /// Get the intersection point closest in XY to the target point.
        /// </summary>
        /// <param name="interCollection">The intersection collection.</param>
        /// <param name="targetPoint">The source XY.</param>
        /// <returns>The target XY.</returns>
        private DPoint3d GetClosestPoint(LinearIntersectionCollection interCollection, DPoint3d targetPoint)
        {
            // Seeds from item 0, so an empty collection fails here; callers must pass at least one
            // intersection. Ties keep the first found, because the test is strictly less than.
            DPoint3d solutionPoint = interCollection.Item(0).PointOn1.Coordinates;
            double minDist = targetPoint.DistanceXY(solutionPoint);

            foreach (LinearIntersection crossProduct in interCollection)
            {
                DPoint3d aux2dSolutionPoint = crossProduct.PointOn1.Coordinates;

                if (targetPoint.DistanceXY(aux2dSolutionPoint) < minDist)
                {
                    minDist = targetPoint.DistanceXY(aux2dSolutionPoint);
                    solutionPoint = aux2dSolutionPoint;
                }
            }

            return solutionPoint;
        }

        /// <summary>
        /// Gets value1 observed by this rule.
        /// </summary>
        private double Value1
        {
            get
            {
                // A station value is the constrained point's distance along its element.
                if (m_entryType1.Value == OrdinateType.Station)
                {
                    ConstrainedPointEntity2d contrainedPoint = StationPointOne;
                    if (contrainedPoint != null)
                        return contrainedPoint.DistanceAlong;
                }
                else
                {
                    // Only a SignedDistanceEntry is read as an offset; any other entry type falls
                    // through to 0.
                    SignedDistanceEntry value = GetEntry((uint)EntryTags.Entry1) as SignedDistanceEntry;
                    if (value != null)
                        return value.Value;
                }

                // Zero is the fallback when no constrained point or signed entry exists, for
                // example 0 offset meaning the alignment itself.
                return 0;
            }
        }


        /// <summary>
        /// Gets value2 observed by this rule.
        /// </summary>
        private double Value2
        {
            get
            {
                // Mirrors Value1 for the second slot.
                if (m_entryType2.Value == OrdinateType.Station)
                {
                    ConstrainedPointEntity2d contrainedPoint = StationPointTwo;
                    if (contrainedPoint != null)
                        return contrainedPoint.DistanceAlong;
                }
                else
                {
                    SignedDistanceEntry value = GetEntry((uint)EntryTags.Entry2) as SignedDistanceEntry;
                    if (value != null)
                        return value.Value;
                }

                return 0;
            }
        }

        /// <summary>
        /// Construct constraint element from Station or Offset entry.
        /// </summary>
        /// <param name="entity">Reference entity.</param>
        /// <param name="entry">Station or Offset entry.</param>
        /// <param name="value">Value.</param>
        /// <returns>The constraint element, or null if the entity is not valid.</returns>
        private LinearElement ConstraintElement(LinearEntity entity, OptionEntry<OrdinateType> entry, double value)
        {
            LinearElement element = null;
            // A 3d element is reduced to its plan parent, as in the constructor.
            LinearEntity2d linearElement = entity as LinearEntity2d;
            LinearEntity3d linearElement3d = entity as LinearEntity3d;
            if (linearElement3d != null)
            {
                linearElement = linearElement3d.ParentActiveLinearEntity2dInPlan;
            }

            // An entity that is not Valid gives null, and ConstructTarget then returns the
            // undefined point.
            if (linearElement != null && entity.State == State.Valid)
            {
                if (entry.Value == OrdinateType.Station)
                {
                    // Station gives a constraint across the alignment at that distance; offset
                    // gives a parallel curve at the signed distance.
                    element = ConstraintElementConstructor.Station(linearElement.BaseGeometry, value);
                }
                else
                {
                    element = ConstraintElementConstructor.Offset(linearElement.BaseGeometry, value);
                }
            }
            return element;
        }

        /// <inheritdoc/>
        protected override DPoint3d ConstructTarget()
        {
            DPoint3d output = Helper.UndefinedPoint;
            DPoint3d localCrossProduct = output;

            LinearElement elem1 = ConstructionElementOne();
            LinearElement elem2 = ConstructionElementTwo();

            // Without both construction elements there is no intersection, so the solution point
            // is left as it was.
            if (elem1 == null || elem2 == null)
                return output;

            LinearIntersectionCollection iez1ez2 = elem1.Intersect(elem2);
            // Picks one point from possibly several intersections, using the value seeded by
            // InitializeCrossProductValue.
            localCrossProduct = CrossProductFromIntersection(iez1ez2);
            // The constrained points are reset to their own distances after the intersection, so
            // their positions match the values that were used.
            if (m_entryType1.Value == OrdinateType.Station)
            {
                StationPointOne.SetDistanceAlong(Value1);
            }

            if (m_entryType2.Value == OrdinateType.Station)
            {
                StationPointTwo.SetDistanceAlong(Value2);
            }

            // An undefined result leaves the previous solution coordinates in place.
            if (!localCrossProduct.Equals(output))
                SolutionPoint.PointElement.Coordinates = localCrossProduct;

            if (!localCrossProduct.Equals(output))
                SolutionPoint.PointElement.Coordinates = localCrossProduct;

            return localCrossProduct;
        }

        /// <inheritdoc/>
        protected override LinearElement ConstructionElementOne()
        {
            return ConstraintElement(this.ReferenceLinearElementOne, m_entryType1, Value1);
        }

        /// <inheritdoc/>
        protected override LinearElement ConstructionElementTwo()
        {
            return ConstraintElement(this.ReferenceLinearElementTwo, m_entryType2, Value2);
        }

        /// <summary>
        /// Gets the snap mode.
        /// </summary>
        /// <value>Snap mode.</value>
        SnapPositionType ISnapMode.SnapMode
        {
            // Always CivilAccudraw, whatever PositionTypeOption holds.
            get { return SnapPositionType.CivilAccudraw; }
        }

        /// <summary>
        /// Gets the reference1 object.
        /// </summary>
        /// <value>The reference1 object.</value>
        GeometricEntity ISnapMode.Reference1
        {
            get { return ReferenceLinearElementOne; }
        }

        /// <summary>
        /// Gets the reference2 object.
        /// </summary>
        /// <value>The reference2 object.</value>
        GeometricEntity ISnapMode.Reference2
        {
            get { return ReferenceLinearElementTwo; }
        }
    }
}
