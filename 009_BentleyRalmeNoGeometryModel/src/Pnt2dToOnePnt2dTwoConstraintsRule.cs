using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.Logging;
using System;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Pnt2dToOnePnt2dTwoConstraintsRule.
    /// </summary>
    public class Pnt2dToOnePnt2dTwoConstraintsRule : BaseTwoConstraintsRule, ISnapMode
    {
        private Bentley.Logging.ILogger m_logger = null;
        private OptionEntry<OrdinateType> m_entryType1 = new OptionEntry<OrdinateType>(OrdinateType.None);
        private OptionEntry<OrdinateType> m_entryType2 = new OptionEntry<OrdinateType>(OrdinateType.None);
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);

        /// <summary>
        /// Protected default constructor, to create Pnt2dToOnePnt2dTwoConstraintsRule instance.
        /// </summary>
        protected Pnt2dToOnePnt2dTwoConstraintsRule()
            : base()
        {
        }

        /// <summary>
        /// Create Pnt2dToOnePnt2dTwoConstraintsRule instance.
        /// </summary>
        /// <returns>The new created Pnt2dToOnePnt2dTwoConstraintsRule instance.</returns>
        internal static Pnt2dToOnePnt2dTwoConstraintsRule Create()
        {
            return new Pnt2dToOnePnt2dTwoConstraintsRule();
        }

        /// <summary>
        /// Construct a new Pnt2dToOnePnt2dTwoConstraintsRule instance.
        /// Z coordinate of solutionPoint is preserved. (geometry inclusion rule will determine if it is 2d or 3d rule).
        /// </summary>
        /// <param name="civilModel">Civil Model.</param>
        /// <param name="referencePoint">The referenced point for this rule.</param>
        /// <param name="entry1">Entry 1 Object.</param>
        /// <param name="entryType1">Entry1 observed by this rule dX, dY, Dir or Dist.</param>
        /// <param name="entry2">Entry 2 Object</param>
        /// <param name="entryType2">Entry 2 observed by this rule dX, dY, Dir or Dist.</param>
        /// <param name="originRotation">The origin rotation entry.</param>
        /// <param name="solutionPoint">Point as solution.</param>
        /// <param name="positionType">Position entry.</param>
        /// <param name="targetPoint">The target point.</param>
        /// <param name="holdTarget">To hold target static.</param>
        /// <remarks>Assuming the constructor arguments are validated. Constructor does not validate entry parameters.</remarks>
        public Pnt2dToOnePnt2dTwoConstraintsRule(CivilModel civilModel, PointEntity2d referencePoint, BaseDoubleEntry entry1, OptionEntry<OrdinateType> entryType1, BaseDoubleEntry entry2, OptionEntry<OrdinateType> entryType2, AngleEntry originRotation, OptionEntry<SnapPositionType> positionType, PointEntry solutionPoint, PointEntity2d targetPoint, bool holdTarget)
       : base(civilModel, targetPoint, holdTarget)
        {
            // The reference point is mandatory; the entries and their types are stored as given
            // and are not checked here.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPoint, referencePoint);
            this.AddEntry((uint)EntryTags.Entry1, entry1);
            this.AddEntry((uint)EntryTags.Entry2, entry2);
            this.AddEntry((uint)EntryTags.OriginRotation, originRotation);
            this.AddEntry((uint)EntryTags.SolutionPoint, solutionPoint);
            m_entryType1 = entryType1;
            m_entryType2 = entryType2;
            m_positionType = positionType;

            // Seeds the choice between the two circle-line intersections with the current
            // solution, so updates keep the nearer one.
            InitializeCrossProductValue(solutionPoint.PointElement.Coordinates, false);

            this.UpdateGeometry();
        }

        /// <summary>
        /// Gets a constraint element from the two entryType1 and entryType2. The method will determine the type of the constraint including slope and perpendicular offset.
        /// </summary>
        /// <returns>A linear element.</returns>
        protected override LinearElement ConstructionElementOne()
        {
            LinearElement output = null;
            // Only the dX or dY plus distance pairs use construction elements; every other pair is
            // solved directly in ConstructTarget, and this returns null.
            if (HasDX && HasDistance)
            {
                // The line x = reference X + dX; its partner in ConstructionElementTwo is the
                // circle of the given distance around the reference point.
                output = ConstraintElementConstructor.dX(ReferencePoint.Coordinates, dX.Value, 0);
            }
            else if (HasDY && HasDistance)
            {
                output = ConstraintElementConstructor.dY(ReferencePoint.Coordinates, dY.Value, 0);
            }
            return output;
        }

        /// <summary>
        /// Gets a constraint element from the two entryType1 and entryType2. The method will determine the type of the constraint including slope and perpendicular offset.
        /// </summary>
        /// <returns>A linear element.</returns>
        protected override LinearElement ConstructionElementTwo()
        {
            LinearElement output = null;

            if (HasDX && HasDistance)
            {
                output = ConstraintElementConstructor.Distance(ReferencePoint.Coordinates, Distance.Value);
            }
            else if (HasDY && HasDistance)
            {
                output = ConstraintElementConstructor.Distance(ReferencePoint.Coordinates, Distance.Value);
            }
            return output;
        }

        /// <summary>
        /// Set the values of this rule.
        /// Store the given values at the same index as the entryType tags.
        /// Notice SetValues always replaces existing entries that use the same EntryType.
        /// </summary>
        /// <param name="ordType1">Slot one Angle 1 or Distance abbr for Distance or D.</param>
        /// <param name="value1">Angle 1 value on slot one.</param>
        /// <param name="ordType2">Slot one Angle 2/Distance abbr for Distance or D.</param>
        /// <param name="value2">Distance value on slot two.</param>
        public void SetValues(OrdinateType ordType1, double value1, OrdinateType ordType2, double value2)
        {
            // Same type: the value is written into the existing entry; this fails if slot one
            // holds no BaseDoubleEntry.
            if (m_entryType1.Value == ordType1)
            {
                (GetEntry((uint)EntryTags.Entry1) as BaseDoubleEntry).Value = value1;
            }
            else
            {
                // A new type needs an entry of the matching class, so the old entry is swapped, or
                // added if there was none.
                m_entryType1.Value = ordType1;
                BaseDoubleEntry oldEntry = GetEntry((uint)EntryTags.Entry1) as BaseDoubleEntry;
                BaseDoubleEntry newEntry = CreateEntry(ordType1, value1);

                if (oldEntry != null)
                {
                    ReplaceEntry((uint)EntryTags.Entry1, oldEntry, newEntry);
                }
                else
                {
                    this.AddEntry((uint)EntryTags.Entry1, newEntry);
                }
            }

            // Second slot, same rules as the first.
            if (m_entryType2.Value == ordType2)
            {
                (GetEntry((uint)EntryTags.Entry2) as BaseDoubleEntry).Value = value2;
            }
            else
            {
                m_entryType2.Value = ordType2;
                BaseDoubleEntry oldEntry = GetEntry((uint)EntryTags.Entry2) as BaseDoubleEntry;
                BaseDoubleEntry newEntry = CreateEntry(ordType2, value2);

                if (oldEntry != null)
                {
                    ReplaceEntry((uint)EntryTags.Entry2, oldEntry, newEntry);
                }
                else
                {
                    this.AddEntry((uint)EntryTags.Entry2, newEntry);
                }
            }
        }

        /// <summary>
        /// Create an entry based on the OrdinateType.
        /// </summary>
        /// <param name="ordType">Enumeration of slot0 and slot2.</param>
        /// <param name="value">The new value based on the enumeration value, could be Distance.</param>
        /// <returns>The created entry instance.</returns>
        public static BaseDoubleEntry CreateEntry(OrdinateType ordType, double value)
        {
            switch (ordType)
            {
                case OrdinateType.Distance:
                    {
                        return new DistanceEntry(value);
                    }
                case OrdinateType.Direction:
                    {
                        return new DirectionEntry(value);
                    }
                // dX, dY and any other type become a SignedDistanceEntry, so negative values are
                // allowed; Distance and Direction get their own entry classes.
                default:
                    {
                        return new SignedDistanceEntry(value);
                    }
            }
        }

        /// <inheritdoc/>
        public override bool IsReferencedEntityConstant(Entity entity)
        {
            if (entity == SolutionPoint.PointElement)
                return true;

            return base.IsReferencedEntityConstant(entity);
        }

        /// <summary>
        /// Gets referenced X-Y point.
        /// </summary>
        public PointEntity2d ReferencePoint
        {
            get
            {
                return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPoint);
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
        /// Gets the start rotation entry.
        /// </summary>
        public AngleEntry OriginRotation
        {
            get { return GetEntry((uint)EntryTags.OriginRotation) as AngleEntry; }
        }

        /// <summary>
        /// Gets the distance associated for this rule.
        /// </summary>
        public DistanceEntry Distance
        {
            get
            {
                // Slot one is checked first, so if both slots are Distance, slot two's entry is
                // never used. The cast gives null when the stored entry is of another class.
                if (m_entryType1.Value == OrdinateType.Distance)
                {
                    return GetEntry((uint)EntryTags.Entry1) as DistanceEntry;
                }
                else if (m_entryType2.Value == OrdinateType.Distance)
                {
                    return GetEntry((uint)EntryTags.Entry2) as DistanceEntry;
                }
                return null;
            }
        }

        /// <summary>
        /// Checks if the rule has distance entry.
        /// </summary>
        public bool HasDistance
        {
            get
            {
                return (m_entryType1.Value == OrdinateType.Distance || m_entryType2.Value == OrdinateType.Distance);
            }
        }

        /// <summary>
        /// Gets the angle direction associated for this rule.
        /// </summary>
        public DirectionEntry Direction
        {
            get
            {
                if (m_entryType1.Value == OrdinateType.Direction)
                {
                    return GetEntry((uint)EntryTags.Entry1) as DirectionEntry;
                }
                else if (m_entryType2.Value == OrdinateType.Direction)
                {
                    return GetEntry((uint)EntryTags.Entry2) as DirectionEntry;
                }
                return null;
            }
        }

        /// <summary>
        /// Checks if the rule has direction(angle) entry.
        /// </summary>
        public bool HasDirection
        {
            get
            {
                return (m_entryType1.Value == OrdinateType.Direction || m_entryType2.Value == OrdinateType.Direction);
            }
        }

        /// <summary>
        /// Gets the SignedDistance dX associated for this rule.
        /// </summary>
        public SignedDistanceEntry dX
        {
            get
            {
                if (m_entryType1.Value == OrdinateType.dX)
                {
                    return GetEntry((uint)EntryTags.Entry1) as SignedDistanceEntry;
                }
                else if (m_entryType2.Value == OrdinateType.dX)
                {
                    return GetEntry((uint)EntryTags.Entry2) as SignedDistanceEntry;
                }
                return null;
            }
        }

        /// <summary>
        /// Checks if the rule has signed distance dX entry.
        /// </summary>
        public bool HasDX
        {
            get
            {
                return (m_entryType1.Value == OrdinateType.dX || m_entryType2.Value == OrdinateType.dX);
            }
        }

        /// <summary>
        /// Gets the SignedDistance dY associated for this rule.
        /// </summary>
        public SignedDistanceEntry dY
        {
            get
            {
                if (m_entryType1.Value == OrdinateType.dY)
                {
                    return GetEntry((uint)EntryTags.Entry1) as SignedDistanceEntry;
                }
                else if (m_entryType2.Value == OrdinateType.dY)
                {
                    return GetEntry((uint)EntryTags.Entry2) as SignedDistanceEntry;
                }
                return null;
            }
        }

        /// <summary>
        /// Checks if the rule has signed distance dY entry.
        /// </summary>
        public bool HasDY
        {
            get
            {
                return (m_entryType1.Value == OrdinateType.dY || m_entryType2.Value == OrdinateType.dY);
            }
        }

        /// <summary>
        /// Get the solution point used for this rule.
        /// </summary>
        private PointEntry SolutionPoint
        {
            get { return GetEntry((uint)EntryTags.SolutionPoint) as PointEntry; }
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
                    m_logger = ECSystem.Logging.LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <inheritdoc/>
        protected override DPoint3d ConstructTarget()
        {
            DPoint3d output = Helper.UndefinedPoint;
            DPoint3d localCrossProduct = output;

            // Pairs are tried in this order, and the first match wins. A pair with no branch, such
            // as two directions, gives the undefined point.
            if (HasDX && HasDY)
            {
                // Direct offset: reference (10, 5) with dX 3 and dY -2 gives (13, 3). The
                // reference Z is not carried over.
                localCrossProduct = new DPoint3d(ReferencePoint.Coordinates.X + dX.Value, ReferencePoint.Coordinates.Y + dY.Value);
            }
            else if (HasDistance && HasDirection)
            {
                // Direction is in radians from the X axis: distance 10 at pi/2 from (0, 0) gives
                // (0, 10).
                localCrossProduct = ReferencePoint.Coordinates + DPoint3d.Polar(Distance.Value, Bentley.GeometryNET.Angle.FromRadians(Direction.Value));
            }
            else if (HasDX && HasDirection)
            {
                localCrossProduct = ReferencePoint.Coordinates;
                localCrossProduct.X += dX.Value;
                // Point on the ray with the given X shift: dX 4 with direction pi/4 gives a Y
                // shift of 4. This is undefined when the direction is vertical.
                localCrossProduct.Y += dX.Value * Math.Tan(Direction.Value);
            }
            else if (HasDY && HasDirection)
            {
                localCrossProduct = ReferencePoint.Coordinates;
                localCrossProduct.Y += dY.Value;
                // Inverse of the dX case: dY 4 with direction pi/4 gives an X shift of 4. A
                // direction of 0 divides by a zero tangent.
                localCrossProduct.X += dY.Value / Math.Tan(Direction.Value);
            }
            else if (HasDX && HasDistance)
            {
                LinearElement localEndPointElementOne = ConstraintElementConstructor.dX(ReferencePoint.Coordinates, dX.Value, 0);
                LinearElement localEndPointElementTwo = ConstraintElementConstructor.Distance(ReferencePoint.Coordinates, Distance.Value);
                LinearIntersectionCollection iez1ez2 = localEndPointElementOne.Intersect(localEndPointElementTwo);
                // Line and circle meet at up to two points: dX 3 with distance 5 gives Y = ±4, and
                // the seeded value picks one. With |dX| greater than the distance they do not
                // meet.
                localCrossProduct = CrossProductFromIntersection(iez1ez2);
            }
            else if (HasDY && HasDistance)
            {
                LinearElement localEndPointElementOne = ConstraintElementConstructor.dY(ReferencePoint.Coordinates, dY.Value, 0);
                LinearElement localEndPointElementTwo = ConstraintElementConstructor.Distance(ReferencePoint.Coordinates, Distance.Value);
                LinearIntersectionCollection iez1ez2 = localEndPointElementOne.Intersect(localEndPointElementTwo);
                localCrossProduct = CrossProductFromIntersection(iez1ez2);
            }
            // An undefined result leaves the stored solution unchanged.
            if (!localCrossProduct.Equals(output))
                SolutionPoint.PointElement.Coordinates = localCrossProduct;

            return localCrossProduct;
        }

        /// <summary>
        /// Gets the snap mode.
        /// </summary>
        /// <value>Snap mode.</value>
        SnapPositionType ISnapMode.SnapMode
        {
            get { return SnapPositionType.CivilAccudraw; }
        }

        /// <summary>
        /// Gets the reference1 object.
        /// </summary>
        /// <value>The reference1 object.</value>
        GeometricEntity ISnapMode.Reference1
        {
            // Both snap references are the single reference point.
            get { return ReferencePoint; }
        }

        /// <summary>
        /// Gets the reference2 object.
        /// </summary>
        /// <value>The reference2 object.</value>
        GeometricEntity ISnapMode.Reference2
        {
            get { return ReferencePoint; }
        }

        /// <summary>
        /// Check integrity of geometric entities.
        /// </summary>
        /// <param name="report">The ModelIntegrityReport object.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (ReferencePoint == null)
            {
                // The leading true marks each entry as an error; the checks go on so every missing
                // item is reported.
                report.AddLog(true, this, " : Missing ReferencedPoint.");
            }

            // A slot can name dX while holding another entry class; the typed getter then returns
            // null and this reports it.
            if (HasDX && dX == null)
            {
                report.AddLog(true, this, " : Missing dX.");
            }

            if (HasDY && dY == null)
            {
                report.AddLog(true, this, " : Missing dY.");
            }

            if (HasDirection && Direction == null)
            {
                report.AddLog(true, this, " : Missing Direction.");
            }

            if (HasDistance && Distance == null)
            {
                report.AddLog(true, this, " : Missing Distance.");
            }

            // OriginRotation is required here, though no solution above reads it.
            if (OriginRotation == null)
            {
                report.AddLog(true, this, " : Missing OriginRotation.");
            }

            if (SolutionPoint == null)
            {
                report.AddLog(true, this, " : Missing SolutionPoint.");
            }
        }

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
            /// Origin Rotation.
            /// </summary>
            OriginRotation = 2,

            /// <summary>
            /// Solution Point.
            /// </summary>
            SolutionPoint = 3
        };

        /// <summary>
        /// Reference Tag.
        /// </summary>
        private enum ReferenceTag
        {
            /// <summary>
            /// Referenced Point.
            /// </summary>
            ReferencedPoint = 0
        };
    }
}
