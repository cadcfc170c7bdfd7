/*
 * Models cant along a plan alignment. A start/end distance rule limits the stretch of alignment
 * covered. The driving CantRule supplies the alignment, the geometry, the speed table and an
 * optional mainline. The entity keeps an untyped list of cant station points and a set of design
 * constants. Process clears that list and rebuilds it: it strokes the geometry at connection
 * points, looks up a design speed for each station, and adds extra points around element changes,
 * offset by the virtual length. CantStationPoints hands the list out sorted by station, with
 * neighbour links rebuilt on each read. CantCalculator turns those points into a simple
 * calculator, or into a projected one when a mainline exists. Other helpers measure cant from two
 * existing 3D rails and split the points into consecutive ranges.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.DomainModel.Utilities.RailToolsCalculator;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.Rail
    {
    /// <summary>
    /// Nearly every derived value (alignment, geometry, speed table, mainline) comes through
    /// CantRule and is null while DrivingRule is not a CantRule, so callers must expect null until
    /// such a rule drives the entity.
    /// </summary>
    public sealed class CantEntity : FeaturizedEntity, IStationPoints
        {
        /// <summary>
        /// Stamped with SetTag onto the distance rule that the public constructor builds.
        /// </summary>
        public static readonly System.Guid TAG_CantEntity = new System.Guid ("{D1C2D404-7454-477F-8933-D8CFEB0381DE}");

        /// <summary>
        /// Plan space of the model the entity was built in; assigned only by the constructor that
        /// creates the distance rule.
        /// </summary>
        private GeometricSpace m_factorySpace;

        /// <summary>
        /// Holds the start/end distance rule. PartialHorizontalRule casts its content, so any other
        /// object, or none, makes every station property fall back to its default.
        /// </summary>
        private IObjectHolder m_partialHorizontalRuleHolder = new ObjectHolder ();

        /// <summary>
        /// Untyped list of cant station points. Process clears and refills it, the AddStationPoint
        /// overloads append to it, and readers skip items that are not CantStationPoint.
        /// </summary>
        private IList m_cantStationPointListHolder = new ArrayList ();

        /// <summary>
        /// Selects the speed column used by every design speed lookup and by SpeedScheme.
        /// </summary>
        private int m_designSpeedIndex;

        /// <summary>
        /// Length used to spread points around a change of element. A value at or below the station
        /// tolerance switches the extra points off in AddCantPoint.
        /// </summary>
        private DistanceEntry m_virtualLength = new DistanceEntry (5.0);

        /// <summary>
        /// Share of the virtual length placed on the linear side of a tangent/arc change. Its
        /// setter clamps it to the range 0 to 1.
        /// </summary>
        private SlopeEntry m_onLinear = new SlopeEntry (0.5, 2);

        /// <summary>
        /// Passed to both calculator factories as the centre-to-centre value.
        /// </summary>
        private DistanceEntry m_CenterToCenter = new DistanceEntry (1.5);

        private DoubleEntry m_AppliedConstant = new DoubleEntry (7.1);

        private DoubleEntry m_EquilibriumConstant = new DoubleEntry (10.14);

        /// <summary>
        /// Defaults to rotation about the inside rail. It feeds the calculators and the side choice
        /// in CalculateExistingRailCant.
        /// </summary>
        private OptionEntry<CantCalculator.RotateAbout> m_rotateAbout = new OptionEntry<CantCalculator.RotateAbout> (CantCalculator.RotateAbout.InsideRail);

        public const double EquilibriumConstantImperialToMetric = 2.98918;

        /// <summary>
        /// Keeps the last column name matched in SpeedScheme. A lookup that finds no match returns
        /// whatever was stored before.
        /// </summary>
        private string m_speedScheme = "";

        /// <summary>
        /// Counter raised by Touch, for instance after the design speed index changes.
        /// </summary>
        private int m_touchCount;

        /// <summary>
        /// Holders for the two existing 3D rails that CalculateExistingRailCant reads.
        /// </summary>
        private IObjectHolder m_existingLeftRail = new ObjectHolder ();
        private IObjectHolder m_existingRightRail = new ObjectHolder ();

        #region Construction

        /// <summary>
        /// Passes false to the base constructor and leaves the rule holder empty, so
        /// PartialHorizontalRule stays null until the holder is assigned.
        /// </summary>
        private CantEntity () : base (false) { }

        /// <summary>
        /// Internal factory over the private constructor. It yields an entity with no distance
        /// rule, no points and default constants.
        /// </summary>
        internal static CantEntity Create ()
            {
            return new CantEntity ();
            }


        /// <summary>
        /// Builds the start/end distance rule over the given alignment using the caller's distance
        /// definition, and keeps it in the rule holder. The rule's target entity is then adjusted
        /// and tagged.
        /// </summary>
        internal CantEntity (GeometricModel geomModel, ILinearEntity2dFactory factory, LinearEntity2dInPlan alignment, DistanceDefinition distanceDefintion)
            : base (true)
            {
            m_factorySpace = geomModel.PlanSpace;
            LinElemToLinElemStartEndDistanceRule newRule = new LinElemToLinElemStartEndDistanceRule (geomModel.CivilModel, geomModel.PlanSpace, alignment, distanceDefintion, factory, true, true, true);
            m_partialHorizontalRuleHolder.ObjectReference = newRule;
            // The target linear entity produced by the rule is marked as embedded in it.
            newRule.TargetLinearEntity.SetAsEmbedded ();

            // The rule's target entity is classed as internal construction geometry.
            newRule.TargetLinearEntity.GeometryClass = GeometryModel.GeometryClass.InternalConstruction;

            newRule.SetTag (TAG_CantEntity);
            }


        /// <summary>
        /// Null whenever the holder is empty or holds anything other than a
        /// LinElemToLinElemStartEndDistanceRule.
        /// </summary>
        public LinElemToLinElemStartEndDistanceRule PartialHorizontalRule
            {
            get { return m_partialHorizontalRuleHolder.ObjectReference as LinElemToLinElemStartEndDistanceRule; }
            }

        /// <summary>
        /// Replacing the holder swaps the rule behind every station and distance-entry property.
        /// </summary>
        internal IObjectHolder PartialHorizontalRuleHolder
            {
            get { return m_partialHorizontalRuleHolder; }
            set { m_partialHorizontalRuleHolder = value; }
            }

        /// <summary>
        /// With a rule whose start method is not EntireElement, the rule's start distance is used.
        /// Otherwise distance 0 on the alignment is mapped to a distance along the base alignment.
        /// For example, an EntireElement rule ignores StartDistance and starts at the mapped 0.
        /// </summary>
        public double StartStation
            {
            get
                {
                if (PartialHorizontalRule != null && PartialHorizontalRule.StartDistanceMethod.Value != DistanceDefinitionMethod.EntireElement)
                    return PartialHorizontalRule.StartDistance.Value;

                return this.Alignment.AdjustDistanceAlongThisToDistanceAlongBase (0.0);
                }
            }

        /// <summary>
        /// Maps StartStation from a distance along the base alignment into a distance along the
        /// extended alignment.
        /// </summary>
        public double AdjustedStartStation
            {
            get { return Alignment.AdjustDistanceAlongBaseToDistanceAlongExtended(StartStation); }
            }

        /// <summary>
        /// Null without a rule. UpdateStationPoint writes through this entry to pull the start
        /// back.
        /// </summary>
        public DistanceAlongEntry StartDistanceEntry
            {
            get
                {
                if (PartialHorizontalRule != null)
                    return PartialHorizontalRule.StartDistance;

                return null;
                }
            }

        /// <summary>
        /// Reports EntireElement when no rule exists, matching the fallback used by StartStation.
        /// </summary>
        public DistanceDefinitionMethod StartDistanceDefinitionMethod
            {
            get
                {
                if (PartialHorizontalRule != null)
                    return PartialHorizontalRule.StartDistanceMethod.Value;

                return DistanceDefinitionMethod.EntireElement;
                }
            }


        /// <summary>
        /// For EntireElement, the stop is the plan length of the element the rule references;
        /// otherwise it is the rule's end distance. Without a rule it is 0.0, unlike StartStation,
        /// which falls back to the alignment.
        /// </summary>
        public double StopStation
            {
            get
                {
                if (PartialHorizontalRule != null)
                    {
                    if (PartialHorizontalRule.EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                        return PartialHorizontalRule.LinearElementReference.PlanGeometry.Length;

                    return PartialHorizontalRule.EndDistance.Value;
                    }

                return 0.0;
                }
            }

        /// <summary>
        /// Maps StopStation into a distance along the extended alignment, in the same way as
        /// AdjustedStartStation.
        /// </summary>
        public double AdjustedStopStation
            {
            get { return Alignment.AdjustDistanceAlongBaseToDistanceAlongExtended (StopStation); }            
            }

        /// <summary>
        /// Null without a rule. UpdateStationPoint writes through this entry to push the stop
        /// forward.
        /// </summary>
        public DistanceAlongEntry EndDistanceEntry
            {
            get
                {
                if (PartialHorizontalRule != null)
                    return PartialHorizontalRule.EndDistance;

                return null;
                }
            }

        /// <summary>
        /// Reads EntireElement without a rule. The setter does nothing in that case.
        /// </summary>
        public DistanceDefinitionMethod EndDistanceDefinitionMethod
            {
            get
                {
                if (PartialHorizontalRule != null)
                    return PartialHorizontalRule.EndDistanceMethod.Value;

                return DistanceDefinitionMethod.EntireElement;
                }

            set
                {
                if (PartialHorizontalRule != null)
                    PartialHorizontalRule.EndDistanceMethod.Value = value;
                }
            }
        #endregion


        /// <summary>
        /// Names CantObjectSettings as the feature definition type for this entity.
        /// </summary>
        public override Type ApplicationFeatureDefinitionType
            {
            get { return typeof (GeometryModel.ContentManagement.CantObjectSettings); }
            }


        /// <summary>
        /// Null when there is no CantRule; otherwise the rule's cant table.
        /// </summary>
        public CantTableBase CantTable
            {
            get
                {
                CantRule cantRule = this.CantRule;
                if (cantRule == null)
                    return null;

                return cantRule.CantTable;
                }
            }

        /// <summary>
        /// Cast of DrivingRule. It is null when another kind of rule, or no rule, drives the
        /// entity.
        /// </summary>
        public CantRule CantRule
            {
            get
                {
                return this.DrivingRule as CantRule;
                }
            }


        public SpeedTable SpeedTable
            {
            get
                {
                if (CantRule == null)
                    return null;
                return CantRule.SpeedTable;
                }
            }

        /// <summary>
        /// Alignment the CantRule is laid on. CalculateExistingRailCant and CreateConstrainedPoint
        /// both read it.
        /// </summary>
        public LinearEntity2dInPlan Alignment
            {
            get
                {
                if (CantRule == null)
                    return null;

                return CantRule.Alignment;
                }
            }

        /// <summary>
        /// True when the rule's alignment is the given alignment or that alignment's base entity.
        /// For example, passing an entity whose BaseLinearEntity2d is the rule alignment gives
        /// true. A null argument or a missing rule gives false.
        /// </summary>
        public bool AlignmentRepresentedByCant (LinearEntity2dInPlan alignment)
            {
            LinearEntity2dInPlan rAlignment = CantRule?.Alignment;
            if (rAlignment == null)
                return false;
            if (rAlignment == alignment)
                return true;
            return rAlignment == alignment?.BaseLinearEntity2d;
            }

        /// <summary>
        /// Builds a new calculator on each read. Without a mainline it uses this entity's sorted
        /// points. With a mainline it projects the mainline's points and geometry onto this
        /// geometry between StartStation and StopStation.
        /// </summary>
        public CantCalculator CantCalculator
            {
            get
                {
                if (MainlineCant == null)
                    return CantCalculator.CreateSimpleCant (CantStationPoints, CenterToCenter, RotateAboutValue);

                return CantCalculator.CreateProjectedCant (MainlineCant.CantStationPoints, CenterToCenter, RotateAboutValue, MainlineCant.Geometry, Geometry, StartStation, StopStation);
                }
            }

        public LinearElement Geometry
            {
            get
                {
                CantRule cantRule = this.CantRule;
                if (cantRule == null)
                    return null;

                return cantRule.Geometry;
                }
            }

        /// <summary>
        /// Mainline named by the CantRule. When present, this entity's points are projected and
        /// UpdateCant and UpdateSpeed do nothing.
        /// </summary>
        public CantEntity MainlineCant
            {
            get
                {
                CantRule cantRule = this.CantRule;
                if (cantRule == null)
                    return null;

                return cantRule.MainlineCant;
                }
            }



        /// <summary>
        /// Raw stored list, unsorted and possibly holding deleted points. Process clears it in
        /// place, and the setter replaces the list object.
        /// </summary>
        internal IList CantStationPointList
            {
            get { return m_cantStationPointListHolder; }
            set { m_cantStationPointListHolder = value; }
            }

        internal IObjectHolder ExistingLeftRailHolder
            {
            get { return m_existingLeftRail; }
            set { m_existingLeftRail = value; }
            }
        internal IObjectHolder ExistingRightRailHolder
            {
            get { return m_existingRightRail; }
            set { m_existingRightRail = value; }
            }

        /// <summary>
        /// Null unless the left holder holds a LinearEntity3d.
        /// </summary>
        public LinearEntity3d ExistingLeftRail
            {
            get { return m_existingLeftRail.ObjectReference as LinearEntity3d; }
            }
        public LinearEntity3d ExistingRightRail
            {
            get { return m_existingRightRail.ObjectReference as LinearEntity3d; }
            }

        /// <summary>
        /// Writes into the existing holders instead of replacing them. If either rail is null,
        /// CalculateExistingRailCant returns null.
        /// </summary>
        public void SetExistingRails (LinearEntity3d leftRail, LinearEntity3d rightRail)
            {
            m_existingLeftRail.ObjectReference = leftRail;
            m_existingRightRail.ObjectReference = rightRail;
            }

        /// <summary>
        /// Ascending order by station. Equal stations compare as 0, and List.Sort is not stable, so
        /// points sharing a station may come out in any order.
        /// </summary>
        private static int CompareStationPoint (CantStationPoint p1, CantStationPoint p2)
            {
            if (p1.Station < p2.Station)
                return -1;
            else if (p1.Station > p2.Station)
                return 1;
            else
                return 0;
            }

        /// <summary>
        /// Links each point to its neighbours in list order. Each NextPoint is cleared first, so
        /// the last point ends with null. For [a,b,c]: a.Prev=null and a.Next=b, b.Prev=a and
        /// b.Next=c, c.Prev=b and c.Next=null.
        /// </summary>
        private static void SetNextPoints (List<CantStationPoint> points)
            {
            CantStationPoint lastPoint = null;
            foreach (var point in points)
                {
                point.NextPoint = null;
                if (null != lastPoint)
                    lastPoint.NextPoint = point;
                point.PrevPoint = lastPoint;
                lastPoint = point;
                }
            }

        /// <summary>
        /// Deferred iterator. On the first MoveNext it copies the valid points, sorts them and
        /// relinks them, so the neighbour links on the shared point objects change on every
        /// enumeration. Later yields walk the copy, so appending to the stored list during
        /// enumeration does not disturb it.
        /// </summary>
        public IEnumerable<CantStationPoint> CantStationPoints
            {
            get
                {
                List<CantStationPoint> sorted = new List<CantStationPoint> ();
                foreach (var item in this.CantStationPointList)
                    {
                    CantStationPoint point = item as CantStationPoint;
                    if (point != null)
                        {
                        // Points whose EntityID carries this marker are left out of both the
                        // result and the neighbour chain.
                        if (point.EntityID.Contains ("DELETED_INSTANCE"))
                            continue;
                        sorted.Add (point);
                        }
                    }
                // sort points
                sorted.Sort (CompareStationPoint);
                // Links follow the filtered, sorted order, so a deleted point is never anyone's
                // neighbour.
                SetNextPoints (sorted);
                foreach (var point in sorted)
                    yield return point;
                }
            }
        #region Constants

        #region All Constants Entries

        /// <summary>
        /// This Property is internal to used by the Transition and Ruling Rules as well as the Checker. NOT in the API for Object Model.
        /// </summary>
        internal DoubleEntry AppliedConstantEntry
            {
            get
                {
                return m_AppliedConstant;
                }
            }

        /// <summary>
        /// This Property is internal to used by the Transition and Ruling Rules as well as the Checker. NOT in the API for Object Model.
        /// </summary>
        internal DoubleEntry EquilibriumConstantEntry
            {
            get
                {
                return m_EquilibriumConstant;
                }
            }

        #endregion

        #region All Constants
        /// <summary>
        /// This property gets or sets the percent of the Applied Constant.
        /// The Applied Constant is the percent of the Equilibrium Constant, which is by default, set to 10.14 inches.
        /// </summary>
        public double AppliedConstant
            {
            get
                {
                return AppliedConstantEntry.Value;
                }

            // Negative input is stored as its magnitude, for example -7.1 becomes 7.1. No upper
            // bound is applied.
            set
                {
                AppliedConstantEntry.Value = Math.Abs (value);
                }
            }

        /// <summary>
        /// This property gets or sets the amount that the Equilibrium Constant is set to. The Equilibrium Constant is set to 10.14 inches by default.
        /// </summary>
        public double EquilibriumConstant
            {
            get
                {
                return EquilibriumConstantEntry.Value;
                }

            set
                {
                // Stores the magnitude, so the equilibrium constant can never be negative.
                EquilibriumConstantEntry.Value = Math.Abs (value);
                }
            }


        ///<summary>
        /// This value represents the Center To Center distance which is a constant from the Civil Engineering Design we used as input for the functionality.
        ///The Center To Center distance is used to Calculate Cant and will always be in the units of Meter.
        ///</summary>
        public DistanceEntry CenterToCenterEntry
            {
            get
                {
                return m_CenterToCenter;
                }
            }

        ///<summary>
        /// This property gets or sets the Center To Center Entry value which is a constant from the Civil Engineering Design we used as input for the functionality.
        /// The Center To Center distance is used to Calculate Cant and will always be in the units of Meter.
        /// </summary>
        public double CenterToCenter
            {
            get
                {
                return CenterToCenterEntry.Value;
                }

            set
                {
                // Stores the magnitude: -1.5 becomes 1.5 before it reaches the calculators.
                CenterToCenterEntry.Value = Math.Abs (value);
                }
            }

        /// <summary>
        /// This Property defines the rotate about point for the main cant entity.
        ///</summary>
        public OptionEntry<CantCalculator.RotateAbout> RotateAboutEntry
            {
            get { return m_rotateAbout; }
            // Replacing the entry object changes what RotateAboutValue reads and writes.
            internal set { m_rotateAbout = value; }
            }

        /// <summary>
        /// This Property defines the rotate about point for the main cant entity.
        ///</summary>
        public CantCalculator.RotateAbout RotateAboutValue
            {
            get { return m_rotateAbout.Value; }
            set { m_rotateAbout.Value = value; }
            }

        internal DistanceEntry VirtualLengthEntry
            {
            get
                {
                return m_virtualLength;
                }
            }

        /// <summary>
        /// This property defines the VirtualLength which is the distance measured along tangent from SP to FC of the Spiral. 
        /// Use with Constant Effective Grade Mode as default header and Uniform Cant Gradient Mode as an individual cant point setting.
        /// </summary>
        public double VirtualLength
            {
            get
                {
                return VirtualLengthEntry.Value;
                }

            set
                {
                // Stores the magnitude. Setting it at or below the station tolerance stops
                // AddCantPoint from inserting virtual transitions.
                VirtualLengthEntry.Value = Math.Abs (value);
                }
            }

        internal SlopeEntry OnLinearEntry
            {
            get
                {
                return m_onLinear;
                }
            }

        /// <summary>
        /// This property defines the floating point value representing the Percentage (or portion) of the spiral in linear (opposed to Balance). The input of this property will be: .95 = 95% etc...
        /// This is in the same unit you see on the TransitionDialog on the Banking Table or for the Default Cant Header Settings.
        /// </summary>
        public double OnLinear
            {
            get
                {
                return OnLinearEntry.Value;
                }

            // Clamps to the range 0 to 1. For example, 1.5 stores 1.0, -0.2 stores 0.0 and 0.95 is
            // kept.
            set
                {
                // the input must be in percent form ex .30 = 30%
                if (value < 0)
                    {
                    OnLinearEntry.Value = 0.0;
                    }
                else if (value > 1)
                    {
                    OnLinearEntry.Value = 1.0;
                    }
                else
                    {
                    OnLinearEntry.Value = value;
                    }
                }
            }

        #endregion

        #endregion

        /// <summary>
        /// Returns a fresh copy, empty when there is no speed table, so callers can count and index
        /// it without null checks and without changing the table.
        /// </summary>
        public IList<SpeedSection> SpeedSections
            {
            get
                {
                if (SpeedTable != null)
                    {
                    return new List<SpeedSection> (SpeedTable.SpeedSections);
                    }

                return new List<SpeedSection> ();
                }
            }

        public int DesignSpeedIndex
            {
            get { return m_designSpeedIndex; }
            // The internal setter only stores the index. It neither touches the entity nor
            // recomputes point speeds; UpdateSpeed does that.
            internal set { m_designSpeedIndex = value; }
            }

        /// <summary>
        /// This function sets the designspeed index and touches the cant object.
        /// </summary>
        public void SetDesignSpeedIndex (int value)
           {
            // Sets the index, then raises the touch counter; the speeds stored on the points are
            // left as they were.
            DesignSpeedIndex = value;
            Touch ();
            }

        /// <summary>
        /// Scans the active columns for the one whose SpeedIndex equals the design speed index. The
        /// first match wins and is cached in m_speedScheme.
        /// </summary>
        public string SpeedScheme
            {
            get
                {
                var speedTable = SpeedTable;
                if (speedTable != null)
                    {
                    foreach (var column in speedTable.ActiveSpeedColumns)
                        {
                        if (column.SpeedIndex == m_designSpeedIndex)
                            {
                            m_speedScheme = column.ColumnName;
                            break;
                            }
                        }
                    }
                return m_speedScheme;
                }
            }

        /// <summary>
        /// Yields new points for a projected cant and does not store them. Each computed cant point
        /// must map to a mainline point, and the speed comes from the mainline's sections at the
        /// mainline station. Points where either step fails are skipped.
        /// </summary>
        public IEnumerable<CantStationPoint> GetProjectedCantStationPoints ()
            {
            if ((MainlineCant != null) && (MainlineCant.SpeedTable != null))
                {
                IList<SpeedSection> sections = MainlineCant.SpeedSections;
                // Shared across iterations and passed by ref, so each lookup starts from the
                // section the previous one found.
                int index = 0;
                foreach (var cantPoint in this.CantCalculator.CantPoints)
                    {
                    ICantPoint projectedCantPoint = null;
                    if (this.CantCalculator.TryGetMainlinePoint (cantPoint.Station, out projectedCantPoint))
                        {
                        double speed = 0.0;
                        if (LookupSpeedAtStation (sections, projectedCantPoint.Station, ref speed, ref index))
                            {
                            // The point is placed at this entity's station, but carries the
                            // calculator's cant, curvature and transition and the mainline
                            // geometry.
                            CantStationPoint point = CantStationPoint.Create (this.CreateConstrainedPoint (cantPoint.Station), cantPoint.Cant, cantPoint.Curvature, cantPoint.Transition, MainlineCant.Geometry);
                            point.SetDesignSpeed (speed, this);
                            yield return point;
                            }
                        }
                    }
                }
            }

        /// <summary>
        /// Does nothing for projected cant. Otherwise it re-evaluates the design speed of each
        /// stored, non-deleted point in station order, leaving a point unchanged when no section
        /// gives a speed.
        /// </summary>
        internal void UpdateSpeed ()
            {
            if (this.MainlineCant != null)
                return;

            if (SpeedTable != null)
                {
                IList<SpeedSection> sections = SpeedSections;
                int index = 0;
                foreach (CantStationPoint point in CantStationPoints)
                    {
                    double speed = 0.0;
                    if (LookupSpeedAtStation (sections, point.Station, ref speed, ref index))
                        {
                        point.SetDesignSpeed (speed, this);
                        }
                    }
                }
            }


        /// <summary>
        /// Finds the section holding the station and requires it to have at least one design speed.
        /// It passes the following section, if any, and the design speed index to
        /// DesignSpeedAtStation. For example, with three sections and the last one found,
        /// nextSection is null. On false, speed keeps the caller's value.
        /// </summary>
        public bool LookupSpeedAtStation (IList<SpeedSection> sections, double station, ref double speed, ref int index)
            {
            SpeedSection section = GeometryModel.SpeedTable.LookupSpeedAtStation (sections, station, ref index);
            if (section != null && section.DesignSpeeds != null && section.DesignSpeedList.Count > 0)
                {
                SpeedSection nextSection = null;
                if (index + 1 < sections.Count)
                    nextSection = sections [index + 1];

                speed = section.DesignSpeedAtStation (station, nextSection, DesignSpeedIndex);
                return true;
                }
            return false;
            }

        /// <summary>
        /// Geometry changes are handled entirely by UpdateCant.
        /// </summary>
        internal void UpdateGeometry ()
            {
            UpdateCant ();
            }

        /// <summary>
        /// Radius is the inverse of curvature: 0.002 gives 500 and -0.002 gives -500. Zero
        /// curvature gives positive infinity. The entity's range then grows to cover the point; for
        /// example, a start at 100 and a point moved to 90 set StartDistance to 90. A point inside
        /// the range leaves it alone.
        /// </summary>
        private void UpdateStationPoint (CantStationPoint point, LinearPoint lp, double speed)
            {
            // Set Radius
            if (lp.Curvature != 0.0)
                point.Radius = 1.0 / lp.Curvature;
            else
                point.Radius = double.PositiveInfinity;

            // Set Bend Type
            point.Curvature = GetCurvatureType (lp.Curvature);

            // Set Design Speed
            point.SetDesignSpeed (speed, this);

            // Update start distance
            if (StartDistanceEntry != null)
                {
                if (point.Station < StartStation)
                    StartDistanceEntry.Value = point.Station;
                }

            // Update end dist
            if (EndDistanceEntry != null)
                {
                if (point.Station > StopStation)
                    EndDistanceEntry.Value = point.Station;
                }
            }

        /// <summary>
        /// The point moves only if a speed is found at the new station; otherwise it is left
        /// untouched. After the move, its radius, bend, speed, range effect and transition are all
        /// re-derived from the geometry at the new station.
        /// </summary>
        public void UpdateCantPointStation (CantStationPoint point, double station)
            {
            IList<SpeedSection> sections = SpeedSections;
            int index = 0;
            double speed = 0;
            if (LookupSpeedAtStation (sections, station, ref speed, ref index))
                {
                point.SetStation (station, this.Geometry);
                LinearPoint lp = this.Geometry.GetPointAtDistanceOffset (point.Station, 0);

                // Update based on geometry
                UpdateStationPoint (point, lp, speed);
                // For a non-complex geometry the element list is null, so the transition comes
                // from the point's own element.
                point.Transition = GetTransitionTypeForPoint (lp, GetGeometryElements ());
                }
            }

        /// <summary>
        /// Projected cant is not rebuilt here, so only a standalone entity regenerates its points.
        /// </summary>
        internal void UpdateCant ()
            {
            if (this.MainlineCant != null)
                // Process projected cant when the mainline's geometry change
                return;
            else
                Process ();
            }


        /// <summary>
        /// Unlike CantStationPoints, this yields in stored order, keeps deleted-marked points, does
        /// not relink, and drops points whose SubComponentIndex is -1.
        /// </summary>
        public IEnumerable<IStationPoint> StationPoints
            {
            get
                {
                foreach (var item in CantStationPointList)
                    {
                    CantStationPoint point = item as CantStationPoint;
                    if ((point != null) && (point.SubComponentIndex != -1))
                        {
                        yield return point;
                        }
                    }
                }
            }


        /// <summary>
        /// Needs a speed table. The list is cleared first, so manual points are lost, and with no
        /// sections it stays empty. Stroked points within tolerance of the start/stop window are
        /// added in order. Afterwards, a point is added at the start and at the stop if no stroked
        /// point landed there.
        /// </summary>
        public void Process ()
            {
            if (this.SpeedTable != null)
                {
                // Clear all points
                this.CantStationPointList.Clear ();

                // Get the speed for the station
                IList<SpeedSection> sections = SpeedSections;
                if (sections.Count > 0)
                    {
                    bool foundStart = false;
                    bool foundStop = false;
                    int index = 0;
                    LinearPoint prev = null;
                    LinearElement [] elements = GetGeometryElements ();

                    // Iterate through all points
                    foreach (LinearPoint linePoint in this.Geometry.StrokeByConnectionPoints ((ConnectionPointTypes) int.MaxValue))
                        {
                        // Only process points between the start and stop station
                        if (linePoint.DistanceAlong > StartStation - ComparisonHelpers.STATION_TOLERANCE &&
                            linePoint.DistanceAlong < StopStation + ComparisonHelpers.STATION_TOLERANCE)
                            {
                            // set flags
                            if (Math.Abs (linePoint.DistanceAlong - StartStation) < ComparisonHelpers.STATION_TOLERANCE)
                                foundStart = true;
                            if (Math.Abs (linePoint.DistanceAlong - StopStation) < ComparisonHelpers.STATION_TOLERANCE)
                                foundStop = true;

                            // Add points between Start and Stop Along
                            AddCantPoint (linePoint, prev, sections, elements, ref index);
                            // prev advances only over points inside the window, so the first point
                            // inside has a null prev and is always added as a plain point.
                            prev = linePoint;
                            }
                        }

                    // Check if we need to add points at start and stop stations
                    if (!foundStart)
                        AddStationPoint (StartStation, sections, elements);
                    if (!foundStop)
                        AddStationPoint (StopStation, sections, elements);
                    }
                }
            }

        /// <summary>
        /// Starts its section search from index 0. Unlike AddCantPoint, it does not require the
        /// section to list design speeds.
        /// </summary>
        private void AddStationPoint (double station, IList<SpeedSection> sections, LinearElement [] elements)
            {
            LinearPoint lp = this.Geometry?.GetPointAtDistanceOffset (station, 0);
            if (lp != null)
                {
                int index = 0;
                SpeedSection section = GeometryModel.SpeedTable.LookupSpeedAtStation (sections, lp.DistanceAlong, ref index);
                if (section != null)
                    {
                    SpeedSection nextSection = null;
                    if (index + 1 < sections.Count)
                        nextSection = sections [index + 1];

                    double designSpeed = section.DesignSpeedAtStation (lp.DistanceAlong, nextSection, DesignSpeedIndex);
                    CantStationPoint point = CreateFromLinearPoint (elements, lp, designSpeed);
                    AddPoint (point);
                    }
                }
            }

        /// <summary>
        /// Adds either one plain point or a virtual transition, depending on the kinds of the
        /// previous and current elements. A change is seen only when both points resolve to
        /// different sub-elements of a complex geometry, so spirals or non-complex geometry always
        /// give a plain point.
        /// </summary>
        private void AddCantPoint (LinearPoint point, LinearPoint prev, IList<SpeedSection> sections, LinearElement [] elements, ref int index)
            {
            SpeedSection section = GeometryModel.SpeedTable.LookupSpeedAtStation (sections, point.DistanceAlong, ref index);
            if (section != null && section.DesignSpeeds != null && section.DesignSpeedList.Count > 0)
                {
                SpeedSection nextSection = null;
                if (index + 1 < sections.Count)
                    nextSection = sections [index + 1];

                double designSpeed = section.DesignSpeedAtStation (point.DistanceAlong, nextSection, DesignSpeedIndex);

                // Check for transition points to insert virtual length
                LinearElement prevElement = GetElementForPoint (prev, elements);
                LinearElement element = GetElementForPoint (point, elements);
                ICantPoint.TransitionType prevTransition = GetTransitionTypeForPoint (prev, elements);
                ICantPoint.TransitionType transition = GetTransitionTypeForPoint (point, elements);

                bool elementsAreDifferent = prevElement != null && element != null && prevElement != element;

                // Tangent to arc. With virtual length 5 and OnLinear 0.3, a change at 200 gives
                // points at 198.5 and 203.5.
                if (elementsAreDifferent && prevTransition == ICantPoint.TransitionType.Linear && transition == ICantPoint.TransitionType.Circular
                    && this.VirtualLength > ComparisonHelpers.STATION_TOLERANCE)
                    {
                    InsertVirtualTransition (elements, prev, this.OnLinear, point, 1.0 - this.OnLinear, designSpeed);
                    }
                else if (elementsAreDifferent && prevTransition == ICantPoint.TransitionType.Circular && transition == ICantPoint.TransitionType.Linear
                    && this.VirtualLength > ComparisonHelpers.STATION_TOLERANCE)
                    {
                    InsertVirtualTransition (elements, prev, (1.0 - this.OnLinear), point, this.OnLinear, designSpeed);
                    }
                else if (elementsAreDifferent && prevTransition == ICantPoint.TransitionType.Circular && transition == ICantPoint.TransitionType.Circular
                    && this.VirtualLength> ComparisonHelpers.STATION_TOLERANCE)
                    {
                    InsertVirtualTransition (elements, prev, 0.5, point, 0.5, designSpeed);
                    }
                else
                    {
                    CantStationPoint p = CreateFromLinearPoint (elements, point, designSpeed);
                    p.Scissors = this.IsScissors (p);
                    AddPoint (p);
                    }
                }
            }

        /// <summary>
        /// Public manual insert. It appends to the list without clearing or sorting, and returns
        /// null when there is no geometry, no point at the station, or no section there.
        /// </summary>
        public CantStationPoint AddStationPoint (double station)
            {
            // Re-evaluate speed at station even though we add it as a manual point
            LinearPoint lp = this.Geometry?.GetPointAtDistanceOffset (station, 0);
            if (lp != null)
                {
                IList<SpeedSection> sections = SpeedSections;
                int index = 0;
                SpeedSection section = GeometryModel.SpeedTable.LookupSpeedAtStation (sections, lp.DistanceAlong, ref index);
                if (section != null)
                    {
                    SpeedSection nextSection = null;
                    if (index + 1 < sections.Count)
                        nextSection = sections [index + 1];

                    double designSpeed = section.DesignSpeedAtStation (lp.DistanceAlong, nextSection, DesignSpeedIndex);
                    LinearElement [] elements = GetGeometryElements ();
                    CantStationPoint point = CreateFromLinearPoint (elements, lp, designSpeed);
                    AddPoint (point);
                    return point;
                    }
                }
            return null;
            }

        /// <summary>
        /// Takes the cant, speed and flags from the caller without any speed lookup, and uses the
        /// caller's element list for the transition type. Nothing is added if the station gives no
        /// point.
        /// </summary>
        public void AddStationPoint (LinearElement [] elements, double station, double cant, double designSpeed, bool adverse, bool scissors)
            {
            LinearPoint lp = this.Geometry?.GetPointAtDistanceOffset (station, 0);
            if (lp != null)
                {
                CantStationPoint point = CreateFromLinearPoint (elements, lp, designSpeed);
                point.Adverse = adverse;
                point.Scissors = scissors;
                point.SetCant (cant);             
                AddPoint (point);
                }
            }


        /// <summary>
        /// Null when the geometry is not a LinearComplex. Otherwise its sub-elements, indexed by a
        /// point's SubComponentIndex.
        /// </summary>
        private LinearElement [] GetGeometryElements ()
            {
            LinearComplex complex = this.Geometry as LinearComplex;
            return complex?.GetSubLinearElements ();
            }

        /// <summary>
        /// Appends with no sorting and no duplicate check; ordering is left to CantStationPoints.
        /// </summary>
        private void AddPoint (CantStationPoint point)
            {
            this.CantStationPointList.Add (point);
            }

        /// <summary>
        /// Builds p0 from point1's curvature and transition, moves it back from point2 by p1 times
        /// the virtual length, and forces its transition to Circular. It builds p3 from point2 and
        /// moves it forward by p2 times the virtual length. This adds two points, or three when the
        /// bend flips side.
        /// </summary>
        private void InsertVirtualTransition (LinearElement [] elements, LinearPoint point1, double p1, LinearPoint point2, double p2, double designSpeed)
            {
            CantStationPoint p0 = CreateFromLinearPoint (elements, point1, designSpeed);
            CantStationPoint p3 = CreateFromLinearPoint (elements, point2, designSpeed);

            p0.SetStation (point2.DistanceAlong - (p1 * VirtualLength), this.Geometry);
            p0.Transition = ICantPoint.TransitionType.Circular;
            AddPoint (p0);

            // Insert punctual change between arc and tangent when level goes to zero
            if (p0.Curvature != Bentley.RalmeNo.LinearGeometry.CurvatureBend.None
                && p3.Curvature != Bentley.RalmeNo.LinearGeometry.CurvatureBend.None
                && p0.Curvature != p3.Curvature)
                {
                CantStationPoint p = CreateFromLinearPoint (elements, point2, designSpeed);
                p.Transition = ICantPoint.TransitionType.Circular;
                p.Cant = 0;
                AddPoint (p);
                }

            p3.SetStation (point2.DistanceAlong + (p2 * VirtualLength), this.Geometry);
            AddPoint (p3);
            }

        /// <summary>
        /// New points start with zero cant. Radius follows the same inverse-curvature rule as
        /// UpdateStationPoint. Returns null when no constrained point could be made, for example
        /// when the alignment's space is not a PlanSpace.
        /// </summary>
        private CantStationPoint CreateFromLinearPoint (LinearElement [] elements, LinearPoint point, double designSpeed)
            {
            ConstrainedPointEntity2d pt = this.CreateConstrainedPoint (point);
            if (null != pt)
                {
                CantStationPoint cantPoint = CantStationPoint.Create (pt, 0, this.GetCurvatureType (point.Curvature), this.GetTransitionTypeForPoint (point, elements), Geometry);

                // Set it with a ConstrainPointEntity2d
                if (point.Curvature != 0)
                    cantPoint.Radius = 1.0 / point.Curvature;
                else
                    cantPoint.Radius = double.PositiveInfinity;

                cantPoint.SetDesignSpeed (designSpeed, this);
                return cantPoint;
                }
            return null;
            }

        /// <summary>
        /// For a complex geometry, the sub-element at the point's SubComponentIndex is used when
        /// that index is within the list. A null point gives None.
        /// </summary>
        private ICantPoint.TransitionType GetTransitionTypeForPoint (LinearPoint point, LinearElement [] elements)
            {
            LinearElement element = point?.LinearElement;
            if ((element is LinearComplex) && (elements != null) && (point.SubComponentIndex < elements.Length))
                element = elements [point.SubComponentIndex];

            return this.GetTransitionTypeOfElement (element);
            }

        /// <summary>
        /// Returns the sub-element only for points on a complex geometry with a usable element
        /// list. Null otherwise, which makes AddCantPoint treat the step as no element change.
        /// </summary>
        private LinearElement GetElementForPoint (LinearPoint point, LinearElement [] elements)
            {
            if ((point?.LinearElement is LinearComplex) && (elements != null) && (point.SubComponentIndex < elements.Length))
                return elements [point.SubComponentIndex];

            return null;
            }

        /// <summary>
        /// Null gives None, arcs give Circular, and any other non-spiral element gives Linear.
        /// Spiral types map through the switch: Biquadratic and XSE both give Cubic, and spiral
        /// types not listed fall back to Clothoid.
        /// </summary>
        private ICantPoint.TransitionType GetTransitionTypeOfElement (LinearElement element)
            {
            if (element == null)
                return ICantPoint.TransitionType.None;
            else if (element is Spiral)
                {
                switch ((element as Spiral).SpiralType)
                    {
                    case SpiralType.PritatorSpiral:
                        return ICantPoint.TransitionType.FiveChordSpiral;
                    case SpiralType.Biquadratic:
                        return ICantPoint.TransitionType.Cubic;
                    case SpiralType.WesternAustralianModified:
                        return ICantPoint.TransitionType.WAModifiedSpiral;
                    case SpiralType.XSE:
                        return ICantPoint.TransitionType.Cubic;
                    case SpiralType.Polynomial:
                        return ICantPoint.TransitionType.Clothoid;                        
                    case SpiralType.MinimumTransition:
                        return ICantPoint.TransitionType.PIASpiral;
                    case SpiralType.ParabolicTangentBlending:
                        return ICantPoint.TransitionType.BritishMinTransitionSpiral;
                    default:
                        return ICantPoint.TransitionType.Clothoid;
                    }
                }
            else if (element is CircularArc)
                {
                return ICantPoint.TransitionType.Circular;
                }
            return ICantPoint.TransitionType.Linear;
            }

        /// <summary>
        /// Sign convention: negative curvature is a left bend, positive is a right bend, and zero
        /// is None. The rotation helpers below use the same convention.
        /// </summary>
        private CurvatureBend GetCurvatureType (double curvature)
            {
            if (curvature < 0)
                return CurvatureBend.Left;
            else if (curvature > 0)
                return CurvatureBend.Right;

            return CurvatureBend.None;
            }

        private bool IsScissors (CantStationPoint cantPoint)
            {
            if (CantStationPointList.Count > 0)
                {
                // Scissors happens when a tangent crossing goes to a tangent ramp, i.e. two points next to each other.
                // We have to check the geometry to see if these are actually across the CP, ignore
                // when they have the same slope.
                CantStationPoint lastPoint = CantStationPointList [CantStationPointList.Count - 1] as CantStationPoint;
                if (IsLinearTransition (lastPoint) && IsLinearTransition (cantPoint))
                    {
                    LinearPoint before = this.Geometry.GetPointAtDistanceOffset (cantPoint.Station - 0.5, 0, 0);
                    LinearPoint after = this.Geometry.GetPointAtDistanceOffset (cantPoint.Station + 0.5, 0, 0);

                    return false;
                    }
                }
            return false;
            }

        /// <summary>
        /// Only FiveChordSpiral and Clothoid transitions count as linear here.
        /// </summary>
        private bool IsLinearTransition (CantStationPoint cantPoint)
            {
            if (cantPoint.Transition == ICantPoint.TransitionType.FiveChordSpiral)
                return true;
            else if (cantPoint.Transition == ICantPoint.TransitionType.Clothoid)
                return true;

            return false;
            }



        /// <summary>
        /// Touch Count for Updates
        /// </summary>
        internal int TouchCount
            {
            get { return m_touchCount; }
            set { m_touchCount = value; }
            }

        /// <summary>
        /// SetDesignSpeedIndex calls this after changing the index.
        /// </summary>
        internal void Touch ()
            {
            m_touchCount++;
            }


        /// <summary>
        /// The higher rail takes the cant. For example, left 10.2 and right 10.3 give Right; equal
        /// heights give Level.
        /// </summary>
        public ApplyCantTo GetCantAppliedToHighestRail (double leftZ, double rightZ)
            {
            if (leftZ < rightZ)
                return ApplyCantTo.Right;

            if (leftZ > rightZ)
                return ApplyCantTo.Left;

            return ApplyCantTo.Level;
            }

        /// <summary>
        /// On a curve, the side comes from the curvature sign alone, whatever the rail heights. On
        /// a tangent (zero curvature), it falls back to the higher rail.
        /// </summary>
        public ApplyCantTo GetCantForInsideRailRotation (double curvature, double leftZ, double rightZ)
            {
            // Right curve - inside rail is on the right
            if (curvature > 0)
                return ApplyCantTo.Right;

            // Left curve - insider rail is on left
            if (curvature < 0)
                return ApplyCantTo.Left;

            return GetCantAppliedToHighestRail (leftZ, rightZ);
            }

        /// <summary>
        /// Inverse of the inside-rail case: a right curve gives Left and a left curve gives Right.
        /// A tangent again falls back to the higher rail.
        /// </summary>
        public ApplyCantTo GetCantForOutsideRailRotation (double curvature, double leftZ, double rightZ)
            {
            // Right curve - inside rail is on the right
            if (curvature > 0)
                return ApplyCantTo.Left;

            // Left curve - insider rail is on left
            if (curvature < 0)
                return ApplyCantTo.Right;

            return GetCantAppliedToHighestRail (leftZ, rightZ);
            }

        /// <summary>
        /// Center returns immediately. Otherwise an explicit Left or Right rotation wins, and after
        /// that the side found by the inside or outside helper. For example, InsideRail on a right
        /// curve gives Right, and Right rotation on level rails still gives Right. Any other
        /// rotation leaves Level.
        /// </summary>
        public ApplyCantTo GetCantAppliedTo (CantCalculator.RotateAbout rotateAbout, double curvature, double leftZ, double rightZ)
            {
            ApplyCantTo applyCantTo = ApplyCantTo.Level;
            if (rotateAbout == CantCalculator.RotateAbout.InsideRail)
                {
                applyCantTo = this.GetCantForInsideRailRotation (curvature, leftZ, rightZ);
                }
            if (rotateAbout == CantCalculator.RotateAbout.OutsideRail)
                {
                applyCantTo = this.GetCantForOutsideRailRotation (curvature, leftZ, rightZ);
                }
            if (rotateAbout == CantCalculator.RotateAbout.Center)
                return ApplyCantTo.Center;
            else if (rotateAbout == CantCalculator.RotateAbout.Left || applyCantTo == ApplyCantTo.Left)
                return ApplyCantTo.Left;
            else if (rotateAbout == CantCalculator.RotateAbout.Right || applyCantTo == ApplyCantTo.Right)
                return ApplyCantTo.Right;
            else
                return ApplyCantTo.Level;
            }

        public enum ApplyCantTo
            {
            Center,
            Left,
            Right,
            Level
            }

        /// <summary>
        /// Strokes the alignment's base geometry and measures, at each stroke point, how far each
        /// existing rail sits from the rotation reference. It returns two series of (station,
        /// value) pairs, left then right. It returns null when a rail or the alignment is missing,
        /// or when either series has fewer than two entries.
        /// </summary>
        public List<KeyValuePair<string, DPoint2d>> [] CalculateExistingRailCant ()
            {
            if (ExistingLeftRail == null || ExistingRightRail == null)
                return null;

            LinearEntity2dInPlan linearEntity = this.Alignment;
            if (linearEntity == null)
                return null;
            LinearPointCollection pointCollection = BestFitHelpers.GetLinearPointCollection(linearEntity.BaseGeometry, Helpers.DefaultLinearStroking, Helpers.DefaultCurveStroking);

            LinearElement alongRail = null;
            LinearElement acrossRail = null;

            List<KeyValuePair<string, DPoint2d>> pointEntries1 = new List<KeyValuePair<string, DPoint2d>> ();
            List<KeyValuePair<string, DPoint2d>> pointEntries2 = new List<KeyValuePair<string, DPoint2d>> ();

            alongRail = ExistingLeftRail.BaseGeometry;
            acrossRail = ExistingRightRail.BaseGeometry;

            for (int i = 0; i < pointCollection.Count; i++)
                {
                LinearPoint point = pointCollection [i];                

                LinearPoint alongRailLp = null;
                LinearPoint acrossRailLp = null;

                // Z is dropped before normalising, so the cross line is horizontal even on a
                // grade. The CCW turn puts p1 100 units to the left.
                DVector3d vec = point.TangentVector;
                vec.Z = 0;
                vec.NormalizeInPlace ();
                vec = vec.Rotate90CCWXY ();

                DPoint3d p1 = DPoint3d.Add (point.Coordinates, vec, 100.0);

                vec = point.TangentVector;
                vec.Z = 0;
                vec.NormalizeInPlace ();

                // The CW turn puts p2 100 units to the right, giving a 200-unit cross line centred
                // on the alignment point.
                vec = vec.Rotate90CWXY ();
                DPoint3d p2 = DPoint3d.Add (point.Coordinates, vec, 100.0);

                Line line = Line.Create1 (p1, p2);
                // The cross-section line runs 100 units to each side of the alignment point, so a
                // rail further than that from the alignment yields no intersection. Points where
                // either rail is not hit are skipped.
                var alongHits = line.Intersect (alongRail);
                var acrossHits = line.Intersect (acrossRail);
                if (alongHits.Count == 0 || acrossHits.Count == 0)
                    continue;
                // Only the first hit on each rail is used; PointOn2 is taken as the point on the
                // rail.
                alongRailLp = alongHits [0].PointOn2;
                acrossRailLp = acrossHits [0].PointOn2;

                // A hit that lies only on a rail's extension is skipped for this station.
                if (!alongRailLp.IsOnExtension && !acrossRailLp.IsOnExtension)
                    {
                    double z1 = alongRailLp.Coordinates.Z;
                    double z2 = acrossRailLp.Coordinates.Z;
                    double curvature = point.Curvature;
                    double alongStation = point.DistanceAlong;
                    CantCalculator.RotateAbout rotateAbout = RotateAboutValue;
                    double profileOffset = 0;

                    // With an active profile, its elevation at the station is the reference, and a
                    // station outside the profile is skipped. Otherwise the reference is the rail
                    // midpoint: z1 10.0 and z2 10.1 give 10.05.
                    if (this.Alignment.ActiveProfileEntity != null)
                        {
                        LinearPoint profilePoint = this.Alignment.ActiveProfileEntity.ProfileGeometry.GetPointAtX(alongStation);
                        if (profilePoint == null)
                            continue;
                        profileOffset = profilePoint.Coordinates.Y;
                        }
                    else
                        {
                        profileOffset = z1 + ((z2 - z1) / 2);
                        }


                    double cantsView1 = 0.0;
                    double cantsView2 = 0.0;

                    switch (GetCantAppliedTo(rotateAbout, curvature, z1, z2))
                        {
                        // Each rail is measured against the reference: with the midpoint example,
                        // the values are -0.05 and +0.05.
                        case ApplyCantTo.Center:
                            cantsView1 = (z1 - profileOffset);
                            cantsView2 = (z2 - profileOffset);
                            break;
                        // The whole height difference goes on the left: left 10.1 and right 10.0
                        // give 0.1 and 0.
                        case ApplyCantTo.Left:
                            cantsView1 = (z1 - z2);
                            cantsView2 = 0.0;
                            break;
                        case ApplyCantTo.Right:
                            cantsView1 = 0.0;
                            cantsView2 = (z2 - z1);
                            break;
                        case ApplyCantTo.Level:
                            cantsView1 = 0.0;
                            cantsView2 = 0.0;
                            break;
                        }
                    // Keys carry a running index per side, so they stay unique. X is the alignment
                    // station and Y is the cant value.
                    pointEntries1.Add(new KeyValuePair<string, DPoint2d> ("EXISTING_L_POINT_" + pointEntries1.Count.ToString(), new DPoint2d(point.DistanceAlong, cantsView1)));
                    pointEntries2.Add(new KeyValuePair<string, DPoint2d>("EXISTING_R_POINT_" + pointEntries2.Count.ToString(), new DPoint2d(point.DistanceAlong, cantsView2)));
                    }
                }
            if (pointEntries1.Count > 1 && pointEntries2.Count > 1)
                return new List<KeyValuePair<string, DPoint2d>> []{ pointEntries1, pointEntries2 };
            return null;
            }

        /// <summary>
        /// Orders cant points by ascending station, like CompareStationPoint, for GetCantRanges.
        /// </summary>
        class CantPointComparer : IComparer<ICantPoint>
            {
            public int Compare (ICantPoint x, ICantPoint y)
                {
                if (x.Station < y.Station)
                    return -1;
                else if (x.Station > y.Station)
                    return 1;
                else
                    return 0;
                }
            }

        /// <summary>
        /// Read-only span between two cant points. RangeIndex is the position of its start point in
        /// the sorted list, or -1 for filler ranges.
        /// </summary>
        public class CantRange
            {
            private ICantPoint m_startPoint;
            private ICantPoint m_endPoint;
            private int m_rangeIndex;

            public CantRange(ICantPoint startPoint, ICantPoint endPoint, int rangeIndex)
                {
                m_startPoint = startPoint;
                m_endPoint = endPoint;
                m_rangeIndex = rangeIndex;
                }

            public ICantPoint StartPoint
                {
                get { return m_startPoint; }
                }

            public ICantPoint EndPoint
                {
                get { return m_endPoint; }
                }

            public int RangeIndex
                {
                get { return m_rangeIndex; }
                }
            }

        /// <summary>
        /// Reads the stored list as it stands, without the deleted filter of CantStationPoints, and
        /// sorts it by station. Adjacent pairs form ranges: points at 100, 200 and 350 give
        /// (100,200,#0) and (200,350,#1). Filler ranges with zero cant can then cover the uncovered
        /// ends of the geometry.
        /// </summary>
        public IList<CantRange> GetCantRanges (out List<ICantPoint> cantPoints, bool includeStartAndEndFillerRanges)
             {
             cantPoints = new List<ICantPoint>();
             var cantRanges = new List<CantRange>();
             for (int i = 0; i < this.CantStationPointList.Count; i++)
                 {
                 cantPoints.Add(this.CantStationPointList[i] as ICantPoint);
                 }
             cantPoints.Sort(new CantPointComparer());

             for (int i = 0; i < cantPoints.Count - 1; i++)
                 {
                 CantRange range = new CantRange (cantPoints [i] as CantStationPoint, cantPoints [i + 1] as CantStationPoint, i);
                 cantRanges.Add (range);
                 }

             // Create two filler ranges for start and end cant if there are not created after editing cant ranges
             if (includeStartAndEndFillerRanges)
                 {
                // With fewer than two points there are no ranges, so a single filler range from
                // the geometry's start point to its end point is added.
                if (cantRanges.Count == 0)
                    {
                    // If no ranges, we need to add two to cover geometry
                    cantRanges.Add(new CantRange(CantStationPoint.Create(this.CreateConstrainedPoint(this.Geometry.StartPoint), 0, Bentley.RalmeNo.LinearGeometry.CurvatureBend.None, ICantPoint.TransitionType.None, this.Geometry), CantStationPoint.Create(this.CreateConstrainedPoint(this.Geometry.EndPoint), 0, Bentley.RalmeNo.LinearGeometry.CurvatureBend.None, ICantPoint.TransitionType.None, this.Geometry), -1));
                    }
                 else
                    {
                    // On geometry from 0 to 500 with a first point at 100, this inserts a leading
                    // filler (0,100,-1). The start check uses the station tolerance.
                    if (cantRanges.First().StartPoint.Station > this.Geometry.StartPoint.DistanceAlong + ComparisonHelpers.STATION_TOLERANCE)
                        {
                        cantRanges.Insert(0, new CantRange(CantStationPoint.Create(this.CreateConstrainedPoint(this.Geometry.StartPoint), 0, Bentley.RalmeNo.LinearGeometry.CurvatureBend.None, ICantPoint.TransitionType.None, this.Geometry), CantStationPoint.Create(this.CreateConstrainedPoint(cantRanges.First().StartPoint.Station), 0, Bentley.RalmeNo.LinearGeometry.CurvatureBend.None, ICantPoint.TransitionType.None, this.Geometry), -1));
                        }
                    // With a last point at 350, this appends a trailing filler (350,500,-1). The
                    // end check uses the distance tolerance.
                    if (cantRanges.Last().EndPoint.Station < this.Geometry.EndPoint.DistanceAlong - ComparisonHelpers.DISTANCE_TOLERANCE)
                        {
                        cantRanges.Add(new CantRange(CantStationPoint.Create(this.CreateConstrainedPoint(cantRanges.Last().EndPoint.Station), 0, Bentley.RalmeNo.LinearGeometry.CurvatureBend.None, ICantPoint.TransitionType.None, this.Geometry), CantStationPoint.Create(this.CreateConstrainedPoint(this.Geometry.EndPoint), 0, Bentley.RalmeNo.LinearGeometry.CurvatureBend.None, ICantPoint.TransitionType.None, this.Geometry), -1));
                        }
                    }
                }     
                return cantRanges;
             }


        /// <summary>
        /// Builds the point on the element the distance rule references, at zero offset, with the
        /// parameter taken from a DistanceAlongEntry for the station. A station of exactly 0, a
        /// reference that is not a LinearEntity2d, or an alignment space that is not a PlanSpace
        /// leaves the result null.
        /// </summary>
        private ConstrainedPointEntity2d CreateConstrainedPoint (double station)
            {
            ConstrainedPointEntity2d retVal = null;
            LinearEntity2d alignment = this.PartialHorizontalRule.LinearElementReference as LinearEntity2d;
            if (alignment != null)
                {
                    DistanceAlongEntry alongEntry = new DistanceAlongEntry(station);
                    PlanSpace planSpace = this.Alignment.GeometricSpace as PlanSpace;
                    if (planSpace != null)
                    {
                        
                    DPoint3d coordinate = alignment.BaseGeometry.GetPointAtDistanceOffset(station, 0).Coordinates;
                    if (station != 0)
                        retVal = planSpace.CreateConstrainedPointEntity2d(int.MaxValue, this.CantRule, alignment, coordinate, false, alongEntry.Parameter);
                    }
                }

            return retVal;       
            }

        /// <summary>
        /// Builds the point directly from the given linear point on the CantRule's alignment. It is
        /// null when that alignment's space is not a PlanSpace.
        /// </summary>
        private ConstrainedPointEntity2d CreateConstrainedPoint (LinearPoint lp)
            {
            ConstrainedPointEntity2d retVal = null;

            PlanSpace planSpace = this.Alignment.GeometricSpace as PlanSpace;
            if (planSpace != null)
                retVal = planSpace.CreateConstrainedPointEntity2d(int.MaxValue, this.CantRule, this.Alignment, lp);

            return retVal;
            }
        }
    }
