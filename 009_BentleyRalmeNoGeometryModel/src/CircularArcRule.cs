/*
 * Builds a horizontal circular arc on the circle given by a CircleRule, taking its start direction
 * and sweep angle from definition methods that can be swapped. The constructors store the circle
 * rule, register its center and radius as mandatory references, set the hand and pass the
 * ArcDefinition to SetArcDefinition. SetArcDefinition either stores a direction entry under a tag
 * or records a referenced element, and then writes the method values. ConstructTarget later reads
 * these values through CalculatedStartDirection and CalculatedSweepAngle and hands center, radius,
 * start and sweep to CircularArc.Create1. CheckIntegrity, the referenced-entity enumeration and
 * EntriesAffectedByRule each combine what the method values require or what the circle rule
 * contributes with what the base class contributes.
 */
using System;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem;
using Bentley.Logging;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
    {
    #region Interface
    public class CircularArcRule : BaseStartAndEndLinElemRefHorizontalRule
        {
        #region Members, construtors

        /// <remarks/>
        enum EntryTag : int
            {
            /// <summary>
            /// Keys under which the start and end direction entries are added, replaced, removed
            /// and read back through GetEntry.
            /// </summary>
            StartDirection = 1,
            EndDirection = 2,
            };

        /// <remarks/>
        enum ReferenceTag : int
            {
            /// <summary>
            /// Keys for reference entities; CircleCenter and CircleRadius carry the circle rule's
            /// target point and radius, and SetCircleRule replaces them by these same keys.
            /// </summary>
            CircleRadius = 1,
            CircleCenter = 2,
            StartElement = 3,
            EndElement = 4,
            };

        /// <summary>
        /// Holds the circle rule; the CircleRule property reads it with an as-cast, so anything
        /// other than a CircleRule reads back as null.
        /// </summary>
        private IObjectHolder m_circleRuleHolder = new ObjectHolder();
        /// <summary>
        /// Defaults are Right hand, Direction at start and SweepAngle at end; SetArcDefinition
        /// writes into the Value of these objects rather than replacing them.
        /// </summary>
        private OptionEntry<Hand> m_hand = new OptionEntry<Hand>(LinearGeometry.Hand.Right);
        private OptionEntry<ArcDefinitionMethod> m_startArcDefinition = new OptionEntry<ArcDefinitionMethod>(ArcDefinitionMethod.Direction);
        private OptionEntry<ArcDefinitionMethod> m_endArcDefinition = new OptionEntry<ArcDefinitionMethod>(ArcDefinitionMethod.SweepAngle);

        /// <summary>
        /// Created on first use by Log.
        /// </summary>
        private ILogger m_logger;

        /// <summary>
        /// Empty constructor for this class
        /// </summary>
        protected CircularArcRule()
            {
            }

        /// <summary>
        /// Instantiate an empty object.
        /// </summary>
        internal static CircularArcRule Create()
            {
            // No circle rule is set here, so CircleRule stays null until the holder's
            // ObjectReference is assigned.
            return new CircularArcRule();
            }

        /// <summary>
        /// Constructor used to create an CircularArcRule whose geometry is built by a factory.
        /// </summary>
        /// <param name="civilModel">A pointer to the CivilModel of the CircularArcRule</param>
        public CircularArcRule(CivilModel civilModel, CircleRule circleRule, OptionEntry<Hand> arcHand, ArcDefinition arcDefinition, 
                               ILinearEntity2dFactory factory)
            : base(civilModel)
            {
            // The holder is filled first because the next two lines read the rule's target point
            // and radius from it.
            m_circleRuleHolder.ObjectReference = circleRule;
            AddMandatoryReferenceEntity((uint)ReferenceTag.CircleCenter, circleRule.TargetCenterPoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.CircleRadius, circleRule.TargetRadius);
            Hand = arcHand;
            SetArcDefinition(arcDefinition);

            // Runs last, after the hand and the definition are stored, because the computed
            // directions read them.
            CreateGeometry(factory, false);
            }

        /// <summary>
        /// Constructor used to create an CircularArcRule
        /// </summary>
        public CircularArcRule(CivilModel civilModel, CircleRule circleRule, OptionEntry<Hand> arcHand, ArcDefinition arcDefinition,
                               LinearEntity2d targetEl)
            : base(civilModel)
            {
            m_circleRuleHolder.ObjectReference = circleRule;
            AddMandatoryReferenceEntity((uint)ReferenceTag.CircleCenter, circleRule.TargetCenterPoint);
            AddMandatoryReferenceEntity((uint)ReferenceTag.CircleRadius, circleRule.TargetRadius);
            Hand = arcHand;
            SetArcDefinition(arcDefinition);

            // Uses an existing element as the target instead of building one through a factory,
            // then refreshes its geometry.
            SetTargetEntity(targetEl, false);
            UpdateGeometry();
            }
        #endregion

        #region Public properties/fields/constants
        /// <summary>
        /// The circle rule on which the arc lies.
        /// </summary>
        public CircleRule CircleRule
            {
            get { return m_circleRuleHolder.ObjectReference as CircleRule; }
            }
        public override BaseGeometricRule EmbeddedRule
            {
            // The circle rule is exposed as the embedded rule of this arc.
            get { return CircleRule; }
            }
        /// <summary>
        /// Hand of the circular arc.
        /// </summary>
        public OptionEntry<Hand> Hand
            {
            get { return m_hand; }
            // Replaces the whole OptionEntry; SetArcDefinition and ConstructTarget then change the
            // Value of whichever object is current.
            set { m_hand=value; }
            }
        /// <summary>
        /// Arc definition method at arc start.
        /// </summary>
        public OptionEntry<ArcDefinitionMethod> StartArcDefinitionMethod
            {
            get { return m_startArcDefinition; }
            set { m_startArcDefinition = value; }
            }
        /// <summary>
        /// Arc definition method at arc end.
        /// </summary>
        public OptionEntry<ArcDefinitionMethod> EndArcDefinitionMethod
            {
            get { return m_endArcDefinition; }
            set { m_endArcDefinition = value; }
            }
        /// <summary>
        /// Start direction entry.
        /// </summary>
        public Entry StartDirectionEntry
            {
            // Null once SetArcDefinition has removed the entry for a tangency or perpendicular
            // start.
            get { return GetEntry((uint)EntryTag.StartDirection); }
            }
        /// <summary>
        /// End direction entry.
        /// </summary>
        public Entry EndDirectionEntry
            {
            get { return GetEntry((uint)EntryTag.EndDirection); }
            }
        #endregion

        #region Public methods 
        /// <summary>
        /// Set method to define arc start and end directions.
        /// </summary>
        /// <param name="arcDefinition">The arc definition.</param>
        public void SetArcDefinition(ArcDefinition arcDefinition)
            {
            // Element-based methods keep no direction entry: any stored one is removed and the
            // element is recorded instead; every other method stores a shallow copy of the
            // definition's entry.
            if (arcDefinition.StartDirectionMethod == ArcDefinitionMethod.TangencyPoint ||
                arcDefinition.StartDirectionMethod == ArcDefinitionMethod.PerpendicularPoint)
                {
                // Checked for null so that nothing is removed when no entry is stored.
                if (StartDirectionEntry != null)
                    RemoveEntry((uint)EntryTag.StartDirection, StartDirectionEntry);
                SetStartReferencedElement(arcDefinition.StartElement);
                }
            else
                {
                // Adds the entry when none exists; the != test skips replacing it when the
                // definition carries the very entry already stored.
                if (StartDirectionEntry == null)
                    AddEntry((uint)EntryTag.StartDirection, arcDefinition.StartDirectionEntry.ShallowCopy());
                else if (StartDirectionEntry != arcDefinition.StartDirectionEntry)
                    ReplaceEntry((uint)EntryTag.StartDirection, StartDirectionEntry, arcDefinition.StartDirectionEntry.ShallowCopy());
                }
            // The end side follows the same rules as the start side, with its own tag and
            // referenced element.
            if (arcDefinition.EndDirectionMethod == ArcDefinitionMethod.TangencyPoint ||
                arcDefinition.EndDirectionMethod == ArcDefinitionMethod.PerpendicularPoint)
                {
                if (EndDirectionEntry != null)
                    RemoveEntry((uint)EntryTag.EndDirection, EndDirectionEntry);
                SetEndReferencedElement(arcDefinition.EndElement);
                }
            else
                {
                if (EndDirectionEntry == null)
                    AddEntry((uint)EntryTag.EndDirection, arcDefinition.EndDirectionEntry.ShallowCopy());
                else if (EndDirectionEntry != arcDefinition.EndDirectionEntry)
                    ReplaceEntry((uint)EntryTag.EndDirection, EndDirectionEntry, arcDefinition.EndDirectionEntry.ShallowCopy());
                }

            // Method values are written after the entries, because the calculated properties cast
            // the stored entry according to these values, so the two must match.
            StartArcDefinitionMethod.Value = arcDefinition.StartDirectionMethod;
            EndArcDefinitionMethod.Value = arcDefinition.EndDirectionMethod;
            }
        /// <summary>
        /// Get the methods used to define arc start and end directions.
        /// </summary>
        public ArcDefinition GetArcDefinition()
            {
            // Rebuilds a definition from the stored method values, passing the stored entries or
            // referenced elements back.
            var arcDefinition = new ArcDefinition();

            // The start switch has no Length or SweepAngle case, so those values leave the start
            // side of the result untouched.
            switch (StartArcDefinitionMethod.Value)
                {
                case ArcDefinitionMethod.Point:
                    // The as-cast yields null if the stored entry has another type; CheckIntegrity
                    // reports that mismatch.
                    arcDefinition.SetStartDirectionByPoint(StartDirectionEntry as PointEntry);
                    break;
                case ArcDefinitionMethod.Direction:
                    arcDefinition.SetStartDirectionByDirection(StartDirectionEntry as DirectionEntry);
                    break;
                case ArcDefinitionMethod.TangencyPoint:
                    arcDefinition.SetStartDirectionByElementTangency(StartReferencedElement);
                    break;
                case ArcDefinitionMethod.PerpendicularPoint:
                    arcDefinition.SetStartDirectionByElementPerpendicular(StartReferencedElement);
                    break;
                }
            switch (EndArcDefinitionMethod.Value)
                {
                case ArcDefinitionMethod.Point:
                    arcDefinition.SetEndDirectionByPoint(EndDirectionEntry as PointEntry);
                    break;
                case ArcDefinitionMethod.Direction:
                    arcDefinition.SetEndDirectionByDirection(EndDirectionEntry as DirectionEntry);
                    break;
                case ArcDefinitionMethod.Length:
                    arcDefinition.SetEndDirectionByLength(EndDirectionEntry as DistanceEntry);
                    break;
                case ArcDefinitionMethod.SweepAngle:
                    arcDefinition.SetEndDirectionBySweep(EndDirectionEntry as AngleEntry);
                    break;
                case ArcDefinitionMethod.TangencyPoint:
                    arcDefinition.SetEndDirectionByElementTangency(EndReferencedElement);
                    break;
                case ArcDefinitionMethod.PerpendicularPoint:
                    arcDefinition.SetEndDirectionByElementPerpendicular(EndReferencedElement);
                    break;
                }

            return arcDefinition;
            }

        /// <summary>
        /// Change the circle rule.
        /// </summary>
        /// <param name="circleRule">The new cirle rule.</param>
        public void SetCircleRule(CircleRule circleRule)
            {
            // The holder must already hold a CircleRule, because the old rule's point and radius
            // are needed to replace the references; the hard cast throws on any other type.
            var oldCircleRule = (CircleRule)CircleRuleHolder.ObjectReference;
            CircleRuleHolder.ObjectReference = circleRule;
            // Swaps the mandatory references by tag so that they follow the new circle.
            ReplaceReferenceEntity((uint)ReferenceTag.CircleCenter, oldCircleRule.TargetCenterPoint, circleRule.TargetCenterPoint);
            ReplaceReferenceEntity((uint)ReferenceTag.CircleRadius, oldCircleRule.TargetRadius, circleRule.TargetRadius);
            }
        #endregion

        #region Private properties/fields/constants
        /// <summary>
        /// Direction of the arc start as seen from the circle center; an entry is taken as given,
        /// while a point or an element is turned into the direction from the center toward it.
        /// </summary>
        private double CalculatedStartDirection
            {
            get
                {
                double startDirection = double.NaN;
                if (StartArcDefinitionMethod.Value == ArcDefinitionMethod.Direction)
                    {
                    // A hard cast, so a stored entry of another type throws here, unlike the
                    // as-casts in GetArcDefinition.
                    startDirection = ((DirectionEntry)StartDirectionEntry).Value;
                    }

                else if (StartArcDefinitionMethod.Value == ArcDefinitionMethod.Point)
                    {
                    // XYZ is taken from the circle but it could be anything else.
                    var startPoint = CircleRule.TargetCenterPoint.Coordinates;
                    // The given point does not need to lie on the circle; only its direction from
                    // the center is used.
                    var endPoint = ((PointEntry)StartDirectionEntry).PointElement.Coordinates;
                    startDirection = BCMath.Direction2d(startPoint.X, startPoint.Y, endPoint.X, endPoint.Y);
                    }
                else if (StartArcDefinitionMethod.Value == ArcDefinitionMethod.TangencyPoint ||
                         StartArcDefinitionMethod.Value == ArcDefinitionMethod.PerpendicularPoint)
                    {
                    // A start method of Length or SweepAngle has no branch and reaches the throw
                    // below.
                    var startPoint = CircleRule.TargetCenterPoint.Coordinates;
                    // Tangency and perpendicular use the point found on the referenced element,
                    // seen from the center.
                    var endPoint = GetPoint(StartArcDefinitionMethod.Value, StartReferencedElement.BaseGeometry);
                    startDirection = BCMath.Direction2d(startPoint.X, startPoint.Y, endPoint.X, endPoint.Y);
                    }
                else
                    throw new System.Exception("Unknown start direction method.");
                return startDirection;
                }
            }

        /// <summary>
        /// Signed sweep from the start direction: after the final adjustment, a positive raw sweep
        /// stays positive for Right and a non-positive one stays as it is for Left.
        /// </summary>
        private double CalculatedSweepAngle
            {
            get
                {
                double sweepAngle;
                // Read first because the Direction, Point and element branches measure the end
                // relative to it.
                double startDirection = CalculatedStartDirection;
                ArcDefinitionMethod endDefinition = EndArcDefinitionMethod.Value;
                Hand hand = Hand.Value;

                //for the end method, calculate sweep angle using the good method
                if (endDefinition == ArcDefinitionMethod.SweepAngle)
                    {
                    // The stored angle gives only the magnitude; Left negates it, so 0.5 with Left
                    // becomes −0.5.
                    sweepAngle = ((hand == LinearGeometry.Hand.Left ? -1 : 1) * ((AngleEntry)EndDirectionEntry).Value);
                    }
                else if (endDefinition == ArcDefinitionMethod.Direction)
                    {
                    sweepAngle = BCMath.AngleBetweenDirections(startDirection, ((DirectionEntry)EndDirectionEntry).Value);
                    }
                else if (endDefinition == ArcDefinitionMethod.Point)
                    {
                    // XYZ is taken from the circle but it could be anything else.
                    var startPoint = CircleRule.TargetCenterPoint.Coordinates;
                    var endPoint = ((PointEntry)EndDirectionEntry).PointElement.Coordinates;
                    // Only the end direction is normalized; the start direction is subtracted as
                    // it is, and the sign adjustment below brings the result back to the hand's
                    // side.
                    sweepAngle = BCMath.NormalizeAngle(BCMath.Direction2d(startPoint.X, startPoint.Y, endPoint.X, endPoint.Y)) - startDirection;
                    }
                else if (endDefinition == ArcDefinitionMethod.TangencyPoint ||
                         endDefinition == ArcDefinitionMethod.PerpendicularPoint)
                    {
                    var startPoint = CircleRule.TargetCenterPoint.Coordinates;
                    // Uses the point on the end element found by GetPoint, seen from the center.
                    var endPoint = GetPoint(endDefinition, EndReferencedElement.BaseGeometry);
                    sweepAngle = BCMath.NormalizeAngle(BCMath.Direction2d(startPoint.X, startPoint.Y, endPoint.X, endPoint.Y)) - startDirection;
                    }
                else if (endDefinition == ArcDefinitionMethod.Length)
                    {
                    // First calculate angle if arc is a full 360, 
                    // this will take into consideration if the hand 
                    // of the arc.
                    double radius = CircleRule.TargetRadius.Distance;
                    // Arc length divided by radius gives radians, e.g. length 50 on radius 100
                    // gives 0.5, and then −0.5 for Left.
                    sweepAngle = ((DistanceEntry)EndDirectionEntry).Value / radius;
                    sweepAngle *= (hand == LinearGeometry.Hand.Left ? -1 : 1);
                    }
                else
                    throw new System.Exception("Unknown End direction method.");

                //if sweepAngle is 0, it create a full circle
                //in consequence adjust angle to make sure the arc isn't a full circle
                if (sweepAngle > 0)
                    {
                    // Moves the sweep onto the hand's side: a raw π/2 with Left becomes π/2 − 2π =
                    // −3π/2, and a raw −π/2 with Right becomes −π/2 + 2π = 3π/2.
                    if (hand == LinearGeometry.Hand.Left)
                        {
                        sweepAngle -= 2 * Math.PI;
                        }
                    }
                else if (hand == LinearGeometry.Hand.Right)
                    {
                    // A raw sweep of exactly 0 with Right becomes 2π here, while with Left it
                    // stays 0.
                    sweepAngle = 2 * Math.PI + sweepAngle;
                    }
                return sweepAngle;
                }
            }

        
        #endregion

        #region Overridden methods

        #region Structure

        /// <summary>
        /// The setter replaces the holder object itself, not only the rule it references.
        /// </summary>
        internal IObjectHolder CircleRuleHolder
            {
            get { return m_circleRuleHolder; }
            set { m_circleRuleHolder = value; }
            }

        private ILogger Log
            {
            get 
                {
                // Created on first access and named after the runtime type, so subclasses log
                // under their own name.
                if (m_logger == null)
                    m_logger = ECSystem.Logging.LoggerManager.CreateLogger(GetType().ToString());
                return m_logger;
                }
            }

        /// <summary>
        /// Checks that the entries and elements required by the arc definition methods are present.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // Each missing or wrongly typed entry or element adds a log entry to the report and
            // nothing is thrown; a start method of Length or SweepAngle has no case and is not
            // reported here.
            switch (StartArcDefinitionMethod.Value)
                {
                case ArcDefinitionMethod.Point:
                    if (StartDirectionEntry == null)
                        report.AddLog(true, this, " : Missing StartDirectionEntry.");
                    else if (!(StartDirectionEntry is PointEntry))
                        report.AddLog(true, this, " : StartDirectionEntry isn't PointEntry.");
                    break;
                case ArcDefinitionMethod.Direction:
                    if (StartDirectionEntry == null)
                        report.AddLog(true, this, " : Missing StartDirectionEntry.");
                    else if (!(StartDirectionEntry is DirectionEntry))
                        report.AddLog(true, this, " : StartDirectionEntry isn't DirectionEntry.");
                    break;
                case ArcDefinitionMethod.TangencyPoint:
                    if (StartReferencedElement == null)
                        report.AddLog(true, this, " : Missing StartReferencedElement in ArcDefinitionMethod.TangencyPoint.");
                    break;
                case ArcDefinitionMethod.PerpendicularPoint:
                    if (StartReferencedElement == null)
                        report.AddLog(true, this, " : Missing StartReferencedElement in ArcDefinitionMethod.PerpendicularPoint.");
                    break;
                }

            // The end side accepts all six methods, each checked for the entry type or the
            // referenced element that CalculatedSweepAngle and GetArcDefinition expect.
            switch (EndArcDefinitionMethod.Value)
                {
                case ArcDefinitionMethod.Point:
                    if (EndDirectionEntry == null)
                        {
                        report.AddLog(true, this, " : Missing EndDirectionEntry.");
                        break;
                        }
                    else if (!(EndDirectionEntry is PointEntry))
                        {
                        report.AddLog(true, this, " : EndDirectionEntry isn't PointEntry.");
                        break;
                        }
                    break;
                case ArcDefinitionMethod.Direction:
                    if (EndDirectionEntry == null)
                        {
                        report.AddLog(true, this, " : Missing EndDirectionEntry.");
                        break;
                        }
                    else if (!(EndDirectionEntry is DirectionEntry))
                        {
                        report.AddLog(true, this, " : EndDirectionEntry isn't DirectionEntry.");
                        break;
                        }
                    break;
                case ArcDefinitionMethod.Length:
                    if (EndDirectionEntry == null)
                        {
                        report.AddLog(true, this, " : Missing EndDirectionEntry.");
                        break;
                        }
                    else if (!(EndDirectionEntry is DistanceEntry))
                        {
                        report.AddLog(true, this, " : EndDirectionEntry isn't DistanceEntry.");
                        break;
                        }
                    break;
                case ArcDefinitionMethod.SweepAngle:
                    if (EndDirectionEntry == null)
                        {
                        report.AddLog(true, this, " : Missing EndDirectionEntry.");
                        break;
                        }
                    else if (!(EndDirectionEntry is AngleEntry))
                        {
                        report.AddLog(true, this, " : EndDirectionEntry isn't AngleEntry.");
                        break;
                        }
                    break;
                case ArcDefinitionMethod.TangencyPoint:
                    if (EndReferencedElement == null)
                        {
                        report.AddLog(true, this, " : Missing EndReferencedElement in ArcDefinitionMethod.TangencyPoint.");
                        break;
                        }
                    break;
                case ArcDefinitionMethod.PerpendicularPoint:
                    if (EndReferencedElement == null)
                        {
                        report.AddLog(true, this, " : Missing EndReferencedElement in ArcDefinitionMethod.PerpendicularPoint.");
                        break;
                        }
                    break;
                }
            }

        /// <summary>
        /// Gives the iterator below access to the base implementation.
        /// </summary>
        private IEnumerable<GeometricEntity> GetBaseReferencedGeometricEntities()
            {
            return base.GetReferencedGeometricEntities();
            }

        /// <summary>
        /// Gets an enumerable container providing required entities
        /// for the constraining geometry. Like center point for circleRule,
        /// point of intersection, tangent, etc.
        /// </summary>
        /// <returns></returns>
        protected override IEnumerable<GeometricEntity> GetReferencedGeometricEntities()
            {
            // The circle rule's referenced entities come first, limited to GeometricEntity
            // instances, followed by the base entities; duplicates between the two are not
            // removed.
            foreach (var entity in CircleRule.ReferencedEntities)
                {
                var referencedGeometricEntity = entity as GeometricEntity;
                if (referencedGeometricEntity != null)
                    yield return referencedGeometricEntity;
                }

            foreach (var entity in GetBaseReferencedGeometricEntities())
                yield return entity;
            }

        #endregion

        #region Construction
        /// <summary>
        /// Construct the geometry of target component.
        /// </summary>
        protected override LinearElement ConstructTarget()
            {
            // An invalid circle yields no target at all.
            if (CircleRule.IsValid == false)
                return null;

            // A radius of 0 or a NaN direction or sweep makes the method return null just below.
            double radius = CircleRule.TargetRadius.Distance;

            // Calculate start angle
            double startDirection = CalculatedStartDirection;

            // Calculate sweep angle
            double sweepAngle = CalculatedSweepAngle;

            // Arc is invalid, radius is null
            if (radius == 0 || double.IsNaN(startDirection) || double.IsNaN(sweepAngle))
                return null;

            // sweepAngle is maybe larger then 2PI (circle)
            if (EndArcDefinitionMethod.Value == ArcDefinitionMethod.Length)
                {
                // Rejects a length longer than the circumference, e.g. radius 10 and length 70
                // gives 7 > 2π, so no arc is built.
                if (((DistanceEntry)EndDirectionEntry).Value / radius > 2 * Math.PI)
                    return null;
                }

            // The center is read before the hand update because GetDeductedHand needs it.
            DPoint3d centerPoint = CircleRule.TargetCenterPoint.Coordinates;

            //Updates Hand if circle is by 2 through points.
            //CircleBy2ThroughPointsLengthRule is more flexible than standard rules, 
            //some deducted hand might pass the south, might not, 
            //update hand to make circle valid without directly writting in dgn
            if (CircleRule is CircleBy2ThroughPointsLengthRule)
                {
                var circleRule = (CircleBy2ThroughPointsLengthRule)CircleRule;
                // Overwrites the stored hand for this circle type on every construction.
                Hand.Value = circleRule.GetDeductedHand(centerPoint);
                }

            // Both properties are evaluated again rather than reusing the locals, so a hand
            // changed just above takes effect in the sweep; the earlier values served only the
            // validity checks.
            return Bentley.RalmeNo.LinearGeometry.CircularArc.Create1(centerPoint, radius, CalculatedStartDirection, CalculatedSweepAngle);
            }

        /// <summary>
        /// Projects the circle center onto the extended element, with a skew of π/2 for tangency
        /// and 0 for perpendicular, and returns a projected point; a null or empty projection
        /// returns Helper.UndefinedPoint.
        /// </summary>
        private DPoint3d GetPoint(ArcDefinitionMethod method, LinearElement element)
            {
            double skewAngle = method == ArcDefinitionMethod.TangencyPoint ? Math.PI / 2 : 0.0;

            //Get the projected point on the element
            LinearPointCollection projPointInfos = Helpers.ProjectPointOnExtendedElementWithSkewAngle(element,
                            CircleRule.TargetCenterPoint.Coordinates,
                            skewAngle);


            if (projPointInfos == null)
                return Helper.UndefinedPoint;

            // Picks the first projected point whose distance from the center nearly equals the
            // radius, i.e. a point on the circle; if none matches, uIndex stays 0 and the first
            // point is used.
            if (projPointInfos.Count > 0)
                {
                int uIndex = 0;
                int i = 0;
                foreach (LinearPoint pt in projPointInfos)
                    {
                    double distancePtPoint = BCMath.Distance2d(
                        CircleRule.TargetCenterPoint.Coordinates.X, CircleRule.TargetCenterPoint.Coordinates.Y,
                        pt.Coordinates.X, pt.Coordinates.Y);

                    // With radius 20, a projected point 20 units from the center is chosen over an
                    // earlier one 35 units away.
                    if (ComparisonHelpers.DistancesNearEqual(distancePtPoint, CircleRule.TargetRadius.Distance))
                        {
                        uIndex = i;
                        break;
                        }
                    i++;
                    }
                return projPointInfos.Item(uIndex).Coordinates;
                }

            return Helper.UndefinedPoint; ;
            }
        #endregion

        #region Target parametrization

        /// <summary>
        /// Gets the connection points that can be used by geometric constructions referencing the target.
        /// </summary>
        public override IEnumerable<ConstrainedPointEntity2d> GetConstrainedPoints()
            {
            // Connection points come entirely from the circle rule, not from the arc's ends.
            return CircleRule.GetConstrainedPoints();
            }

        #endregion

        #region Miscellaneous

        /// <summary>
        /// Return the list of entries affected by the rule.
        /// USAGE : At the moment, this method is used in FindComponents in order to get all entries which might change after an update.
        /// </summary>
        /// <returns></returns>
        public override IList<Entry> EntriesAffectedByRule
            {
            get
                {
                // Base entries come first and are copied as they are; circle-rule entries are
                // added only if not already in the list.
                List<Entry> entryList = new List<Entry>();

                foreach (var entry in base.EntriesAffectedByRule)
                    entryList.Add(entry);

                // Add the entries for the circle Rule
                foreach (var entry in CircleRule.EntriesAffectedByRule)
                    if (!entryList.Contains(entry))
                        entryList.Add(entry);

                return entryList;
                }
            }
        #endregion
        #endregion
        }
    #endregion
    }
