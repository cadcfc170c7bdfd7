/*
 * Builds the vertical profile for a transition that runs along a plan reference element and joins
 * a back entity to an ahead entity. The constructors register the three references under EntryTag
 * keys and build geometry at once. ConstructTarget checks that both neighbours resolve to plan
 * geometry and profile geometry, then calls BuildTransition. BuildTransition projects the
 * reference element's start and end onto the neighbours and reads their elevations and grades
 * there. It then chooses a straight chord, a pair of parabolas, a tangent parabola with a line, a
 * reverse parabolic transition or a cubic spline. The Get* accessors and the tag provider take the
 * built target geometry apart again into back curve, ahead curve and line.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using static Bentley.RalmeNo.Model.EnhancedRule;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// 2-point Profile transition
    /// </summary>
    public class ProfileBy2LinearEnt3dTransitionRule : BaseProfileEntityRule, IGeometryTagProvider
    {
        /// <summary>
        /// Tag names passed to GeometryTag.InitializeTag in the nested Tags class; each one names
        /// one piece of the built transition that GetValidGeometryTags can expose.
        /// </summary>
        private const string TAG_BackCurve = "ProfileTransitionBackCurve";
        private const string TAG_AheadCurve = "ProfileTransitionAheadCurve";
        private const string TAG_Line = "ProfileTransitionLine";

        /// <summary>
        /// Backs QuickTransitionMethod and defaults to true, so BuildTransition tries the parabolic
        /// shapes; when false it always emits the straight chord between the in and out points.
        /// </summary>
        private BoolEntry m_parabolic = new BoolEntry(true);

        #region Rule Entry structure
        /// <summary>
        /// Keys under which references are stored; 3d and 2d neighbours use separate tags, which is
        /// how the getters tell which kind a constructor supplied.
        /// </summary>
        private enum EntryTag
        {
            AheadReference = 2,
            BackReference = 3,
            TransitionElement = 4,
            AheadReference2d = 5,
            BackReference2d = 6
        }

        #endregion

        #region Reference Lists
        /// <summary>
        /// Builds a new accessor over this rule on every read; nothing is cached, so each access
        /// reflects the rule's current entries.
        /// </summary>
        private MyRuleReferenceListFactory RuleReferenceList
        {
            get { return new MyRuleReferenceListFactory(this); }
        }

        /// <summary>
        /// Number of profile entities
        /// </summary>
        public int ProfileEntityCount
        {
            // Delegates to a fresh accessor each time, so the count is read live from the rule's
            // entries.
            get { return RuleReferenceList.Count; }
        }

        /// <summary>
        /// The same accessor typed as a RuleInterestAccessor; ProfileEntityList iterates it.
        /// </summary>
        internal RuleInterestAccessor<ComplexRuleEntry> ComplexEntityList
        {
            get { return RuleReferenceList; }
        }

        #endregion

        #region Constructor

        /// <summary>
        /// empty constructor
        /// </summary>
        protected ProfileBy2LinearEnt3dTransitionRule()
        {
        }

        /// <summary>
        /// Uses the protected parameterless constructor, so no references are registered and no
        /// geometry is built until the caller supplies them.
        /// </summary>
        internal static ProfileBy2LinearEnt3dTransitionRule Create()
        {
            return new ProfileBy2LinearEnt3dTransitionRule();
        }
        /// <summary>
        /// Constructor
        /// </summary>
        public ProfileBy2LinearEnt3dTransitionRule(CivilModel civilModel, LinearEntity3d backElementReference,
LinearEntity3d aheadElementReference, LinearEntity2dInPlan referenceElement, BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            // Back, ahead and transition references are all mandatory here, and
            // QuickTransitionMethod keeps its default of true for this first CreateGeometry call.
            this.AddMandatoryReferenceEntity((uint)EntryTag.BackReference, backElementReference);
            this.AddMandatoryReferenceEntity((uint)EntryTag.AheadReference, aheadElementReference);
            this.AddMandatoryReferenceEntity((uint)EntryTag.TransitionElement, referenceElement);
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// constructor
        /// </summary>
        public ProfileBy2LinearEnt3dTransitionRule(CivilModel civilModel, LinearEntity2dInPlan backElementReference,
            LinearEntity2dInPlan aheadElementReference, LinearEntity2dInPlan referenceElement, BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            // Plan entities go under the 2d tags; BackReferenceElement and AheadReferenceElement
            // later reach their 3d form through ActiveLinearEntity3d.
            this.AddMandatoryReferenceEntity((uint)EntryTag.BackReference2d, backElementReference);
            this.AddMandatoryReferenceEntity((uint)EntryTag.AheadReference2d, aheadElementReference);
            this.AddMandatoryReferenceEntity((uint)EntryTag.TransitionElement, referenceElement);
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// constructor
        /// </summary>
        public ProfileBy2LinearEnt3dTransitionRule(CivilModel civilModel, LinearEntity2dInPlan backElementReference,
            LinearEntity2dInPlan aheadElementReference, LinearEntity2dInPlan referenceElement, BoolEntry parabolic,
            BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            // Back and ahead are registered as not mandatory (third argument false) while the
            // transition element stays mandatory. QuickTransitionMethod is assigned before
            // CreateGeometry so the chosen method already applies to the first build.
            this.AddNotMandatoryReferenceEntity((uint)EntryTag.BackReference2d, backElementReference, false);
            this.AddNotMandatoryReferenceEntity((uint)EntryTag.AheadReference2d, aheadElementReference, false);
            this.AddMandatoryReferenceEntity((uint)EntryTag.TransitionElement, referenceElement);
            QuickTransitionMethod = parabolic;
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// constructor
        /// </summary>
        public ProfileBy2LinearEnt3dTransitionRule(CivilModel civilModel, LinearEntity3d backElementReference,
            LinearEntity3d aheadElementReference, LinearEntity2dInPlan referenceElement, BoolEntry parabolic,
            BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            // Same as the 2d overload with the parabolic flag, but the neighbours go under the 3d
            // tags.
            this.AddNotMandatoryReferenceEntity((uint)EntryTag.BackReference, backElementReference, false);
            this.AddNotMandatoryReferenceEntity((uint)EntryTag.AheadReference, aheadElementReference, false);
            this.AddMandatoryReferenceEntity((uint)EntryTag.TransitionElement, referenceElement);
            QuickTransitionMethod = parabolic;
            CreateGeometry(factory, false);
        }

        #endregion

        #region Overriden Properties

        /// <summary>
        /// returns the referenced Element Entity (Path)
        /// </summary>
        public LinearEntity2dInPlan ReferenceElement
        {
            // Its start and end points fix where the transition leaves the back entity and joins
            // the ahead entity, and their DistanceAlong values become the profile X of the in and
            // out points.
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)EntryTag.TransitionElement); }
        }

        /// <summary>
        /// returns the referenced back target Element Entity.
        /// Does not try to return a pure Profile Entity from a 3d Profile Entity reference.
        /// </summary>
        public LinearEntity2dInPlan BackReferenceLinearEntity2dInPlanDirect
        {
            // Reads only the 2d tag, so it is null whenever the back neighbour was registered as a
            // 3d entity.
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)EntryTag.BackReference2d); }
        }

        /// <summary>
        /// returns the referenced back target Element Entity
        /// </summary>
        public LinearEntity3d BackReferenceElement
        {
            get
            {
                // Tries the 3d tag first and falls back to the 2d reference's
                // ActiveLinearEntity3d; it is null when neither tag holds an entity.
                LinearEntity3d entity = GetReferenceEntity<LinearEntity3d>((uint)EntryTag.BackReference);
                if (entity == null)
                {
                    LinearEntity2dInPlan direct = BackReferenceLinearEntity2dInPlanDirect;
                    if (direct != null)
                        return direct.ActiveLinearEntity3d;
                }
                return entity;
            }
        }

        /// <summary>
        /// returns the referenced ahead target Element Entity.
        /// Does not try to return a pure Profile Entity from a 3d Profile Entity reference.
        /// </summary>
        public LinearEntity2dInPlan AheadReferenceLinearEntity2dInPlanDirect
        {
            // Reads only the 2d tag, so it is null whenever the ahead neighbour was registered as
            // a 3d entity.
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)EntryTag.AheadReference2d); }
        }

        /// <summary>
        /// returns the referenced ahead target Element Entity.
        /// </summary>
        public LinearEntity3d AheadReferenceElement
        {
            get
            {
                // Same resolution as BackReferenceElement: 3d tag first, then the 2d reference's
                // active 3d entity.
                LinearEntity3d entity = GetReferenceEntity<LinearEntity3d>((uint)EntryTag.AheadReference);
                if (entity == null)
                {
                    LinearEntity2dInPlan direct = AheadReferenceLinearEntity2dInPlanDirect;
                    if (direct != null)
                        return direct.ActiveLinearEntity3d;
                }
                return entity;
            }
        }

        /// <summary>
        /// returns the referenced back target Element Entity 2d, unwraping it if referenced
        /// by a LinearEntity3d
        /// </summary>
        public LinearEntity2dInPlan BackReferenceLinearEntity2dInPlan
        {
            get
            {
                // When the 3d entity was produced by a LinEnt3dByPlanProfileRule, that rule's plan
                // reference is used; otherwise the entity's parent plan entity is used. Only with
                // no 3d entity at all does it read the 2d tag directly.
                LinearEntity3d e3d = BackReferenceElement;
                if (e3d != null)
                {
                    LinEnt3dByPlanProfileRule rule3d = e3d.GeometricRule as LinEnt3dByPlanProfileRule;
                    if (rule3d != null)
                        return rule3d.ReferenceLinearEntity2dInPlan;
                    else
                        return e3d.ParentActiveLinearEntity2dInPlan;
                }
                else
                {
                    return BackReferenceLinearEntity2dInPlanDirect;
                }
            }
        }

        /// <summary>
        /// returns the referenced ahead target Element Entity 2d, unwraping it if referenced
        /// by a LinearEntity3d
        /// </summary>
        public LinearEntity2dInPlan AheadReferenceLinearEntity2dInPlan
        {
            get
            {
                // Mirrors BackReferenceLinearEntity2dInPlan for the ahead side.
                LinearEntity3d e3d = AheadReferenceElement;
                if (e3d != null)
                {
                    LinEnt3dByPlanProfileRule rule3d = e3d.GeometricRule as LinEnt3dByPlanProfileRule;
                    if (rule3d != null)
                        return rule3d.ReferenceLinearEntity2dInPlan;
                    else
                        return e3d.ParentActiveLinearEntity2dInPlan;
                }
                else
                {
                    return AheadReferenceLinearEntity2dInPlanDirect;
                }
            }
        }

        /// <summary>
        /// returns back Profile Geometry
        /// </summary>
        public ProfileElement BackReferenceProfileEntityGeometry
        {
            get
            {
                // The 3d path is taken only for a Valid entity. It prefers the profile of a
                // LinEnt3dByPlanProfileRule, then the parent plan entity's active profile, then
                // the profile of that parent's base entity. A valid entity with neither a
                // plan-profile rule nor a parent yields null. A missing or non-valid entity falls
                // to the plan entity's active profile instead.
                LinearEntity3d entity = BackReferenceElement;
                if ((entity != null) && (entity.State == State.Valid))
                {
                    LinEnt3dByPlanProfileRule rule3d = entity.GeometricRule as LinEnt3dByPlanProfileRule;
                    if (rule3d != null)
                        return rule3d.ReferenceProfileEntityGeometry;
                    else if (entity.ParentActiveLinearEntity2dInPlan != null)
                    {
                        ProfileElement profileEntityGeo = entity.ParentActiveLinearEntity2dInPlan.ActiveProfileGeometry;
                        if (profileEntityGeo != null)
                            return profileEntityGeo;
                        else if (entity.ParentActiveLinearEntity2dInPlan.BaseLinearEntity2d != null)
                        {
                            // Falls back to the base plan entity's active profile when the parent
                            // plan entity has none of its own.
                            return (entity.ParentActiveLinearEntity2dInPlan.BaseLinearEntity2d
                                        as LinearEntity2dInPlan).ActiveProfileGeometry;
                        }
                        else
                            return null;
                    }
                }
                else
                {
                    LinearEntity2dInPlan xyEntity = BackReferenceLinearEntity2dInPlan;
                    if (xyEntity != null)
                        return xyEntity.ActiveProfileGeometry;
                }
                return null;
            }
        }

        /// <summary>
        /// returns ahead Profile Geometry
        /// </summary>
        public ProfileElement AheadReferenceProfileEntityGeometry
        {
            get
            {
                // Mirrors BackReferenceProfileEntityGeometry for the ahead side, with the same
                // resolution order.
                LinearEntity3d entity = AheadReferenceElement;
                if ((entity != null) && (entity.State == State.Valid))
                {
                    LinEnt3dByPlanProfileRule rule3d = entity.GeometricRule as LinEnt3dByPlanProfileRule;
                    if (rule3d != null)
                        return rule3d.ReferenceProfileEntityGeometry;
                    else if (entity.ParentActiveLinearEntity2dInPlan != null)
                    {
                        ProfileElement profileEntityGeo = entity.ParentActiveLinearEntity2dInPlan.ActiveProfileGeometry;
                        if (profileEntityGeo != null)
                            return profileEntityGeo;
                        else if (entity.ParentActiveLinearEntity2dInPlan.BaseLinearEntity2d != null)
                        {
                            return (entity.ParentActiveLinearEntity2dInPlan.BaseLinearEntity2d
                                        as LinearEntity2dInPlan).ActiveProfileGeometry;
                        }
                        else
                            return null;
                    }
                }
                else
                {
                    LinearEntity2dInPlan xyEntity = AheadReferenceLinearEntity2dInPlan;
                    if (xyEntity != null)
                        return xyEntity.ActiveProfileGeometry;
                }
                return null;
            }
        }

        /// <summary>
        /// Returns a list of the tracks used by this rule
        /// </summary>
        public ProfileEntity[] ProfileEntityList
        {
            get
            {
                // The array is sized from the accessor count; an entry whose LinearEntity2d is not
                // a ProfileEntity leaves a null slot through the as cast.
                ProfileEntity[] le = new ProfileEntity[ComplexEntityList.Count];
                int i = 0;
                foreach (ComplexRuleEntry r in ComplexEntityList)
                {
                    le[i++] = r.LinearEntity2d as ProfileEntity;
                }

                return le;
            }
        }

        #endregion

        /// <summary>
        /// Transition method
        /// </summary>
        public BoolEntry QuickTransitionMethod { get => m_parabolic; set => m_parabolic = value; }

        /// <summary>
        /// Works in the reference element's own stationing: X is distance along it and Y is
        /// elevation. Returns null when either neighbour's profile cannot be evaluated at its
        /// station.
        /// </summary>
        private ProfileElement BuildTransition()
        {
            List<ProfileElement> transitions = new List<ProfileElement>();
            ProfileParabola[] curves = null;

            // These two points are the plan positions where the transition starts and ends.
            LinearPoint stationPt = ReferenceElement.Geometry.StartPoint;
            LinearPoint endPt = ReferenceElement.Geometry.EndPoint;
            // The start point is projected square onto the back entity, and the projection
            // parameter is converted to distance along that entity's base. This is the X used to
            // index its profile.
            LinearPoint stationbackPt = BackReferenceLinearEntity2dInPlan.Geometry.ProjectPointOnPerpendicular(stationPt.Coordinates);
            double stationback = BackReferenceLinearEntity2dInPlan.AdjustPositionThisToDistanceAlongBase(stationbackPt.Parameter);

            // The end point is handled the same way on the ahead entity.
            LinearPoint stationaheadPt = AheadReferenceLinearEntity2dInPlan.Geometry.ProjectPointOnPerpendicular(endPt.Coordinates);
            double stationahead = AheadReferenceLinearEntity2dInPlan.AdjustPositionThisToDistanceAlongBase(stationaheadPt.Parameter);

            // Sign multipliers that turn a neighbour's grade into a grade along the reference
            // element's direction.
            double gradinv = 1;
            double gradoutv = 1;
            // adjust in and out gradients
            if (Math.Abs(BCMath.AngleBetweenDirections(stationPt.TangentDirection, stationbackPt.TangentDirection)) > Math.PI / 2.0)
            {
                // Tangents more than 90 degrees apart mean the back entity runs opposite to the
                // transition, so its grade is negated. For example, +2% read along the back entity
                // becomes -2% along the transition.
                gradinv = -1;
            }
            if (Math.Abs(BCMath.AngleBetweenDirections(endPt.TangentDirection, stationaheadPt.TangentDirection)) > Math.PI / 2.0)
            {
                gradoutv = -1;
            }
            // The back profile is extended or trimmed so the station lies within its X range,
            // which lets GetPointAtX find a point there. For example, with a profile spanning X
            // 100 to 500 and stationback 80, the start is extended to 80.
            ProfileElement verticalbackline = BackReferenceProfileEntityGeometry;
            if (stationback < verticalbackline.StartPoint.Coordinates.X)
            {
                verticalbackline = verticalbackline.ExtendOrTrimBeginByPointByVerticalProjection(new DPoint3d(stationback, 0),
                        Helpers.DefaultPointToPointTolerance);
            }
            if (stationback > verticalbackline.EndPoint.Coordinates.X)
            {
                verticalbackline = verticalbackline.ExtendOrTrimEndByPointByVerticalProjection(new DPoint3d(stationback, 0),
                    Helpers.DefaultPointToPointTolerance);
            }

            // The ahead profile is adjusted the same way around stationahead.
            ProfileElement verticalaheadline = AheadReferenceProfileEntityGeometry;
            if (stationahead < verticalaheadline.StartPoint.Coordinates.X)
            {
                verticalaheadline = verticalaheadline.ExtendOrTrimBeginByPointByVerticalProjection(new DPoint3d(stationahead, 0),
                        Helpers.DefaultPointToPointTolerance);
            }
            if (stationahead > verticalaheadline.EndPoint.Coordinates.X)
            {
                verticalaheadline = verticalaheadline.ExtendOrTrimEndByPointByVerticalProjection(new DPoint3d(stationahead, 0),
                    Helpers.DefaultPointToPointTolerance);
            }
            // If either lookup still fails, the whole build returns null and ConstructTarget
            // produces no target.
            LinearPoint inLinearPt = verticalbackline.GetPointAtX(stationback);
            LinearPoint outLinearPt = verticalaheadline.GetPointAtX(stationahead);
            if ((inLinearPt == null) || (outLinearPt == null))
            {
                return null; // cannot proceed
            }
            // Each point keeps the neighbour's elevation but takes its X from the reference
            // element's distance along.
            DPoint3d inPoint = new DPoint3d(stationPt.DistanceAlong, inLinearPt.Coordinates.Y);
            DPoint3d outPoint = new DPoint3d(endPt.DistanceAlong, outLinearPt.Coordinates.Y);

            // Each grade is read at the evaluated point on the adjusted profile, then oriented
            // with the sign multiplier.
            double inangle = gradinv * verticalbackline.GetSlopeAtX(inLinearPt.Coordinates.X);
            double outangle = gradoutv * verticalaheadline.GetSlopeAtX(outLinearPt.Coordinates.X);
            DPoint3d pt0 = inPoint;
            DPoint3d pt1 = outPoint;
            double gradIn = inangle;
            double gradOut = outangle;
            // Tangent lines through the in and out points with direction (1, slope), so Y changes
            // by the slope per unit of X. The ±100000 range lets them meet even far outside the
            // transition.
            ProfileLine inline = new ProfileLine(inPoint, new DVector3d(1, inangle, 0), -100000, 100000);
            ProfileLine outline = new ProfileLine(outPoint, new DVector3d(1, outangle, 0), -100000, 100000);
            // The chord from the in point to the out point; its slope decides the flat-chord case
            // below.
            ProfileLine baseline = new ProfileLine(inPoint, outPoint);
            double gbase = baseline.Slope;
            // The split check below compares the tangent intersection's X with 0 and with this
            // length.
            double lengthbase = ReferenceElement.BaseGeometry.Length;
            LinearIntersectionCollection interLine = inline.Intersect(outline);
            // Stays at the origin when the tangents do not intersect; pi.X is then 0, and the
            // strict pi.X > 0 test skips the split parabola.
            DPoint3d pi = DPoint3d.Zero;
            if (interLine.Count > 0)
                pi = interLine.Item(0).PointOn1.Coordinates;
            // Case 1: the chord alone, used when the quick method is off or the chord is level.
            // For example, in Y 10 and out Y 10 give gbase 0 and a single line.
            if (!QuickTransitionMethod.Value || ComparisonHelpers.SlopesNearEqual(gbase, 0))
            {
                transitions.Add(baseline);
            }
            else if (ComparisonHelpers.SlopesNearEqual(inangle, 0) &&
                ComparisonHelpers.SlopesNearEqual(outangle, 0))
            {
                // Case 2: both grades are level but the chord is not, giving two parabolas that
                // meet at the chord midpoint. For in (0,10) and out (100,14), midPt is (50,12).
                // pa0 is built from X 50 - lengthbase to 50 through the in point and then cut back
                // to begin at it; pa1 is built symmetrically toward the out point.
                DPoint3d midPt = new DPoint3d((inPoint.X + outPoint.X) / 2, (inPoint.Y + outPoint.Y) / 2, 0);
                DPoint3d start = new DPoint3d(midPt.X - lengthbase, midPt.Y, 0);
                DPoint3d end = new DPoint3d(midPt.X + lengthbase, midPt.Y, 0);
                ProfileParabola pa0 = ProfileParabolaConstructor.createParabolaByEndPtsAndThruPoint(start, midPt, inPoint);
                ProfileParabola pa1 = ProfileParabolaConstructor.createParabolaByEndPtsAndThruPoint(midPt, end, outPoint);
                pa0 = (ProfileParabola)pa0.ExtendOrTrimBeginByPoint(inPoint);
                pa1 = (ProfileParabola)pa1.ExtendOrTrimEndByPoint(outPoint);
                transitions.Add(pa0);
                transitions.Add(pa1);
            }
            else
            {
                // Case 3: grades of opposite sign, or one of them zero, may allow one tangent
                // parabola plus a straight run.
                bool splitDone = false;
                if (((inangle <= 0) && (outangle >= 0)) || ((inangle >= 0) && (outangle <= 0)))
                {  // Check for split parabola
                    // Both grades must be non-zero, and the tangent intersection must lie strictly
                    // between 0 and lengthbase.
                    if ((inangle != 0) && (outangle != 0) && pi.X > 0 && pi.X < lengthbase)
                    {
                        // The parabola length is twice the distance from the intersection to the
                        // nearer end, so the curve sits symmetrically about it and reaches that
                        // end. With lengthbase 100 and pi.X 70, the length is 60, the curve spans
                        // X 40 to 100 and a line fills 0 to 40. With pi.X 30, the curve spans 0 to
                        // 60 and the line runs on to 100. At exactly pi.X 50 the first branch
                        // applies, giving length 100.
                        double lengthParabola = 2 * (lengthbase - pi.X);
                        bool bLeft = true;
                        if (pi.X < lengthbase / 2)
                        {
                            lengthParabola = 2 * pi.X;
                            bLeft = false;
                        }
                        // When two candidates come back, the one whose start elevation matches the
                        // in point is kept; otherwise the first candidate is taken.
                        curves = ProfileParabolaConstructor.CreateTangentParabolaTwoLinesByLength(inline, outline, lengthParabola);
                        if (curves.Length == 2)
                        {
                            if (ComparisonHelpers.DistancesNearEqual(curves[1].StartPoint.Coordinates.Y, inPoint.Y))
                            {
                                transitions.Add(curves[1]);
                            }
                            else
                            {
                                transitions.Add(curves[0]);
                            }
                        }
                        else if (curves.Length == 1)
                        {
                            transitions.Add(curves[0]);
                        }
                        // bLeft means the curve ends at the out side, so the line is inserted
                        // before it from the in point; otherwise the line is appended after it to
                        // the out point.
                        if (bLeft)
                        {
                            ProfileLine addto = new ProfileLine(inPoint, transitions[0].StartPoint.Coordinates);
                            transitions.Insert(0, addto);
                        }
                        else
                        {
                            ProfileLine addto = new ProfileLine(transitions[0].EndPoint.Coordinates, outPoint);
                            transitions.Add(addto);
                        }
                        splitDone = true;
                    }
                }
                if (!splitDone)
                {
                    // Falls back to a reverse transition of two parabolas between the tangent
                    // lines; when that returns null nothing is added, which triggers the spline
                    // below.
                    curves = ProfileParabolaConstructor.CreateParabolicReverseTransition(inline, inPoint, outline, outPoint, 1.0, ComparisonHelpers.POINT_TOLERANCE * 0.5);
                    if (curves != null)
                    {
                        transitions.Add(curves[0]);
                        transitions.Add(curves[1]);
                    }
                }
            }

            // Spline Option
            if (transitions.Count == 0)
            {
                // Reached only when no earlier case added an element, so the cubic spline is the
                // last resort. It is built from the same end points and oriented grades.
                ProfileElement testx = CreateSpline(pt0.X, pt0.Y, gradIn, pt1.X, pt1.Y, gradOut, 1.0);
                transitions.Add(testx);
            }
            // All pieces are wrapped in one complex, then unnested.
            return Helpers.CreateUnnestedProfileElement(new ProfileComplex(transitions.ToArray()));
        }

        /// <summary>
        /// Fits a cubic in local X starting at 0, strokes a horizontal line of the same length at
        /// strokingInterval, and evaluates the cubic at each stroke point to build a line string.
        /// </summary>
        private ProfileElement CreateSpline(double startDistance, double startLevel, double startSlope,
            double endDistance, double endLevel, double endSlope, double strokingInterval)
        {
            double p1 = 0, p2 = 0, p3 = 0, p4 = 0;// resulting parameters
            double length = endDistance - startDistance;
            // With x1 passed as 0, the solved coefficients give d equal to the start level and c
            // equal to the start slope. For example, levels 10 and 12 with zero slopes over length
            // 100 give a = -0.000004, b = 0.0006, c = 0 and d = 10, and the value at 100 is -4 + 6
            // + 10 = 12.
            Cuban(0.0, startLevel, startSlope, length, endLevel, endSlope, ref p1, ref p2, ref p3, ref p4);

            // Each stroke point's DistanceAlong is the local X measured from 0; with interval 1.0
            // and length 100 the points fall every unit.
            LinearPointCollection listPoints = Line.Create2(new DPoint3d(startDistance, 0), 0.0, length).StrokeByStep(strokingInterval); ;
            DPoint3d[] points = new DPoint3d[listPoints.Count];
            int ctr = 0;
            foreach (LinearPoint lp in listPoints)
            {
                double l = lp.DistanceAlong;
                // The array holds DPoint3d structs, so the fields are set in place; the local X is
                // shifted back by startDistance and Z stays 0.
                points[ctr].X = l + startDistance;
                points[ctr].Y = p1 * l * l * l + p2 * l * l + p3 * l + p4;
                ctr++;
            }
            return new ProfileLineString(points);
        }
        /// <summary>
        /// Cubic interpolation between two points with given slopes
        /// </summary>
        private static void Cuban(double x1, double y1, double g1,
                                                double xn, double yn, double gn,
                                                ref double a, ref double b, ref double c, ref double d)
        {
            // Tolerance shared by the two shortcuts below.
            double zero = 0.001;
            double xn_x1 = xn - x1;
            double yn_y1 = yn - y1;
            double gn_g1 = gn - g1;

            // A span shorter than 0.001 gives all-zero coefficients, so CreateSpline evaluates
            // every point at elevation 0.
            if (Math.Abs(xn_x1) < zero)
            {
                a = 0.0;
                b = 0.0;
                c = 0.0;
                d = 0.0;
                return;
            }

            // When both grades match each other and the chord slope within 0.001, the curve
            // reduces to the straight line y = g1·x + (y1 - g1·x1).
            if (Math.Abs(gn_g1) < zero && Math.Abs(yn_y1 / xn_x1 - g1) < zero)
            {
                a = 0.0;
                b = 0.0;
                c = g1;
                d = y1 - c * x1;
                return;
            }

            // General case: a, b, c and d are chosen so the cubic passes through both points with
            // slope g1 at x1 and gn at xn.
            a = (-2.0 * yn_y1 / xn_x1 + g1 + gn) / (xn_x1 * xn_x1);
            b = (gn_g1 / xn_x1 - 3.0 * a * (x1 + xn)) / 2.0;
            c = yn_y1 / xn_x1 - b * (x1 + xn) - a * (x1 * x1 + xn * xn + x1 * xn);
            d = (y1 + yn - a * (x1 * x1 * x1 + xn * xn * xn) - b * (x1 * x1 + xn * xn) - c * (x1 + xn)) / 2.0;
        }

        /// <summary>
        /// Retrieve the length of the TargetEntity
        /// </summary>
        public double GetLength()
        {
            // Returns the absolute X span of the target's base geometry, so the result does not
            // depend on direction; it is 0 with no target or no geometry.
            if (TargetProfileEntity != null)
            {
                LinearElement curve = TargetProfileEntity.BaseGeometry;
                if (curve != null)
                {
                    return Math.Abs(curve.EndPoint.Coordinates.X - curve.StartPoint.Coordinates.X);
                }
            }
            return 0;
        }
        /// <summary>
        /// Retrieve the smallest VC parameter that defines the Transition
        /// </summary>
        public double GetStartVCParameter()
        {
            // The first sub-element decides the result. For a parabola it is 1/(2·Coefficient), so
            // a coefficient of 0.0005 gives 1000. For a circular arc it is the radius; for
            // anything else it is 0.
            if (TargetProfileEntity != null)
            {
                LinearElement curve = TargetProfileEntity.BaseGeometry;
                if (curve != null)
                {
                    if (curve is ProfileComplex complex)
                    {
                        ProfileElement[] elements = complex.GetSubProfileElements();
                        if (elements.Length < 1)
                            return 0;
                        else if (elements[0] is ProfileParabola parabola)
                        {
                            return 1 / (parabola.Coefficient * 2);
                        }
                        else if (elements[0] is ProfileCircularArc arc)
                        {
                            return arc.Radius;
                        }
                        else
                            return 0;
                    }
                    else if (curve is ProfileParabola parabola)
                    {
                        return 1 / (parabola.Coefficient * 2);
                    }
                    else if (curve is ProfileCircularArc arc)
                    {
                        return arc.Radius;
                    }
                    else
                        return 0;
                }
            }
            return 0;
        }
        /// <summary>
        /// Retrieve the biggest VC parameter that defines the Transition
        /// </summary>
        public double GetEndVCParameter()
        {
            // Same as GetStartVCParameter but reads the last sub-element of a complex, so a single
            // parabola or arc gives the same value from both methods.
            if (TargetProfileEntity != null)
            {
                LinearElement curve = TargetProfileEntity.BaseGeometry;
                if (curve != null)
                {
                    if (curve is ProfileComplex complex)
                    {
                        ProfileElement[] elements = complex.GetSubProfileElements();
                        if (elements.Length < 1)
                            return 0;
                        else if (elements[elements.Length - 1] is ProfileParabola parabola)
                        {
                            return 1 / (parabola.Coefficient * 2);
                        }
                        else if (elements[elements.Length - 1] is ProfileCircularArc arc)
                        {
                            return arc.Radius;
                        }
                        else
                            return 0;
                    }
                    else if (curve is ProfileParabola parabola)
                    {
                        return 1 / (parabola.Coefficient * 2);
                    }
                    else if (curve is ProfileCircularArc arc)
                    {
                        return arc.Radius;
                    }
                    else
                        return 0;
                }
            }
            return 0;
        }
        /// <summary>
        /// Retrieve the BackCurve used in the Transition. May be a ProfileParabola or ProfileCircularArc. If the Transition does not consist of a BackCurve, the Method returns null.
        /// </summary>
        public ProfileElement GetBackCurve()
        {
            // Only a parabola counts: a leading arc or line returns null. A target that is one
            // parabola after unnesting is returned as both the back curve and the ahead curve.
            if (TargetProfileEntity != null)
            {
                LinearElement curve = TargetProfileEntity.BaseGeometry;
                if (curve != null)
                {
                    if (curve is ProfileComplex complex)
                    {
                        ProfileElement[] elements = complex.GetSubProfileElements();
                        if (elements.Length < 1)
                            return null;
                        else if (elements[0] is ProfileParabola parabola)
                        {
                            return elements[0];
                        }
                        else
                            return null;
                    }
                    else if (curve is ProfileParabola parabola)
                    {
                        return curve as ProfileElement;
                    }
                    else
                        return null;
                }
            }
            return null;

        }
        /// <summary>
        /// Retrieve the Line of a Tangent Transition consisting of one ProfileParabola and two ProfileLines.Returns null if not a Tangent Transition or some internal errors occur.
        /// </summary>
        public ProfileElement GetLine()
        {
            // Non-null only when the whole target is a single ProfileLine, as in the
            // straight-chord case after unnesting; any complex target returns null.
            if (TargetProfileEntity != null)
            {
                LinearElement curve = TargetProfileEntity.BaseGeometry;
                if (curve != null)
                {
                    if (curve is ProfileComplex)
                    {
                        return null;
                    }
                    else if (curve is ProfileLine)
                    {
                        return curve as ProfileElement;
                    }
                    else
                        return null;
                }
            }
            return null;

        }
        /// <summary>
        /// Retrieve the AheadCurve used in the Transition. May be a ProfileParabola or ProfileCircularArc. If the Transition does not consist of an AheadCurve, the Method returns null.
        /// </summary>
        public ProfileElement GetAheadCurve()
        {
            // Mirrors GetBackCurve but inspects the last sub-element of a complex target.
            if (TargetProfileEntity != null)
            {
                LinearElement curve = TargetProfileEntity.BaseGeometry;
                if (curve != null)
                {
                    if (curve is ProfileComplex complex)
                    {
                        ProfileElement[] elements = complex.GetSubProfileElements();
                        if (elements.Length < 1)
                            return null;
                        else if (elements[elements.Length - 1] is ProfileParabola parabola)
                        {
                            return elements[elements.Length - 1];
                        }
                        else
                            return null;
                    }
                    else if (curve is ProfileParabola parabola)
                    {
                        return curve as ProfileElement;
                    }
                    else
                        return null;
                }
            }
            return null;
        }

        #region Overriden Methods

        /// <summary>
        /// Get Reference Interest
        /// </summary>
        protected override GeometricEntityReferencingRule.Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            // Entities referenced under the 2d tags ask for Active3dGeometry interest, matching
            // the way BackReferenceElement and AheadReferenceElement reach them through
            // ActiveLinearEntity3d; any other entity defers to the base rule.
            if ((BackReferenceLinearEntity2dInPlanDirect == entity) || (AheadReferenceLinearEntity2dInPlanDirect == entity))
                return GeometricEntityReferencingRule.Linear2dReferenceInterest.Active3dGeometry;
            return base.GetLinear2dReferenceInterest(entity);
        }
        /// <summary>
        /// build the profile with the given parameter
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            // All four lookups must succeed before building; a null return leaves no target. The
            // closedPlanGeometry and profileSpaceRange parameters are not used here.
            if ((AheadReferenceLinearEntity2dInPlan == null) || (AheadReferenceProfileEntityGeometry == null) ||
                (BackReferenceLinearEntity2dInPlan == null) || (BackReferenceProfileEntityGeometry == null))
                return null;
            // A single piece left after unnesting is returned as that piece.
            return BuildTransition();
        }

        #endregion
        #region Tag Management

        #region Tag definitions
        /// <summary>
        /// Arbitrary constant Tags for this geometry.
        /// </summary>
        public static class Tags
        {
            /// <summary>
            /// Each field is filled by GeometryTag.InitializeTag through its ref parameter when the
            /// matching property is read.
            /// </summary>
            private static GeometryTag s_backCurve;
            private static GeometryTag s_aheadCurve;
            private static GeometryTag s_Line;

            /// <summary>
            /// Tag for the back Curve
            /// </summary>
            public static GeometryTag BackCurve => GeometryTag.InitializeTag(ref s_backCurve, TAG_BackCurve);

            /// <summary>
            /// Tag for the ahead Curve
            /// </summary>
            public static GeometryTag AheadCurve => GeometryTag.InitializeTag(ref s_aheadCurve, TAG_AheadCurve);

            /// <summary>
            /// Tag for the Line
            /// </summary>
            public static GeometryTag Line => GeometryTag.InitializeTag(ref s_Line, TAG_Line);

        }
        #endregion

        private List<GeometryTagBucket> GetValidGeometryTags()
        {
            List<GeometryTagBucket> tags = new List<GeometryTagBucket>(3);
            int tag = 0;
            if (GetBackCurve() != null)
            {
                tags.Add(new GeometryTagBucket(++tag, Tags.BackCurve));
            }
            if (GetAheadCurve() != null)
            {
                tags.Add(new GeometryTagBucket(++tag, Tags.AheadCurve));
            }
            if (GetLine() != null)
            {
                tags.Add(new GeometryTagBucket(++tag, Tags.Line));
            }

            return tags;
        }

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            return GetValidGeometryTags();
        }

        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            // Resolves the tag against the same bucket list, passing the target's base geometry
            // cast to LinearComplex; that cast yields null when the target is a single element.
            return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), TargetProfileEntity.BaseGeometry as LinearComplex);
        }
        #endregion

        #region Overridden methods
        /// <summary>
        /// Method used to ensure the integrity of the model related to the respective rule.
        /// </summary>
        /// <param name="report">A container for report Messages that will facilitate fixups.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
        #endregion

        #region Rule reference lists

        /// <summary>
        /// Factory for the Rule reference entries lists
        /// </summary>
        private class MyRuleReferenceListFactory : OrderedNotMandatoryReferencesAccessor<ComplexRuleEntry>
        {
            /// <summary>
            /// constructor
            /// </summary>
            /// <param name="r">the rule</param>
            public MyRuleReferenceListFactory(ProfileBy2LinearEnt3dTransitionRule r) : base(r)
            {
            }
            /// <summary>
            /// Create new entry
            /// </summary>
            protected override ComplexRuleEntry Create()
            {
                return null;
            }
        }
        #endregion

        #region enumation types
        /// <summary>
        /// Enumation type for the method for splining the chord between two parabolae.
        /// </summary>
        public enum SplineParabolae
        {
            /// <summary>
            /// Use the centre parabolae in SplineArc
            /// </summary>
            Parabolae = 0,
            /// <summary>
            /// Spline between the two parabola.
            /// </summary>
            Spline = 1,
            /// <summary>
            /// Use the centre arc in SplineArc
            /// </summary>
            Arcs = 2
        }
        #endregion
    }
}
