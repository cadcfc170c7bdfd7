/*
 * Builds a vertical profile curve, either a parabola or a circular arc, that is tangent to a back
 * profile element and ends at a given end point, and stores the inputs that drive it as tagged
 * entries. Slot 4 is shared by the thru point, VC parameter, radius, end grade and length: the
 * setters replace whatever sits there, and each getter casts it and yields null when the type does
 * not match. ConstructTarget picks the back element and chooses a calculation from the driving
 * value present. It then makes the result run left to right and sets the constrained point. The
 * solution selection steers the length, VC parameter and radius calculations, and ConstructTarget
 * rewrites it from the result in the other cases.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Persistence;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Services;
using Bentley.RalmeNo.Setup.Criteria.Profile;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel {
    public class ProfileCurveToElementRule : ProfileByElementRule {
        /// <summary>
        /// Says which of the four tangent solutions to build. It starts as One, and the
        /// constructors replace it with the caller's entry object itself rather than a copy, so
        /// later writes through SolutionSelect or ConstructTarget change that shared entry.
        /// </summary>
        private OptionEntry<SolutionSelection> m_solutionSelection =
            new OptionEntry<SolutionSelection>(SolutionSelection.One);

        /// <summary>
        /// Adds no entries and builds no geometry, so a rule made this way has only the default
        /// solution selection until entries are set.
        /// </summary>
        protected ProfileCurveToElementRule() {
        } 

        /// <summary>
        /// Factory for the parameterless constructor, reachable only inside this assembly.
        /// </summary>
        internal static ProfileCurveToElementRule Create() {
            return new ProfileCurveToElementRule();
        } 

        ///<summary>
        /// ProfileCurveToElementRule By End GradeThruElementId Constructor
        ///</summary> 
        public ProfileCurveToElementRule(CivilModel civilModel, ProfileEntity referenceProfile, 
            PointEntry thruPoint, PointEntry endPoint, DeltaZEntry vOffset, 
            OptionEntry<SolutionSelection> transitionSolution, 
            PointEntry backSnapPoint, 
            OptionEntry<ProfileCurveGeometry> curveGeometry,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, referenceProfile, vOffset, new TransitionDefinition(),
                    curveGeometry, truncateOption, constrainedPointEntity2dFactory) {
            // Each input is stored as a shallow copy under its tag. A null input leaves its slot
            // empty, and ConstructTarget then uses the origin for a missing end or thru point.
            if (thruPoint != null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, thruPoint.ShallowCopy());
            }

            if (endPoint != null) {
                AddEntry((uint)EntryTag.Endpoint, endPoint.ShallowCopy());
            }

            if (backSnapPoint != null) {
                AddEntry((uint)EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy());
            }

            m_solutionSelection = transitionSolution;
            CreateGeometry(factory, false);
        } 

        ///<summary>
        /// ProfileCurveToElementRule By End GradeVCParameter Constructor
        ///</summary> 
        public ProfileCurveToElementRule(CivilModel civilModel, ProfileEntity referenceProfile, 
            VerticalCurveParameterEntry vcParameter, PointEntry endPoint, DeltaZEntry vOffset, 
            OptionEntry<SolutionSelection> transitionSolution,
            PointEntry backSnapPoint,
            OptionEntry<ProfileCurveGeometry> curveGeometry,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, referenceProfile, vOffset, new TransitionDefinition(),
                    curveGeometry, truncateOption, constrainedPointEntity2dFactory) {
            // Same as the thru-point constructor, but slot 4 carries a VC parameter entry, which
            // ConstructTarget reads only when the curve geometry is a parabola.
            if (vcParameter != null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, vcParameter.ShallowCopy());
            }

            if (endPoint != null) {
                AddEntry((uint)EntryTag.Endpoint, endPoint.ShallowCopy());
            }

            if (backSnapPoint != null) {
                AddEntry((uint)EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy());
            }

            m_solutionSelection = transitionSolution;
            CreateGeometry(factory, false);
        } 

        ///<summary>
        /// ProfileCurveToElementRule By End GradeRadius Constructor
        ///</summary> 
        public ProfileCurveToElementRule(CivilModel civilModel, ProfileEntity referenceProfile, 
            VerticalCurveParameterEntry vcParameter, RadiusEntry radius, PointEntry endPoint, DeltaZEntry vOffset, 
            OptionEntry<SolutionSelection> transitionSolution,
            PointEntry backSnapPoint,
            OptionEntry<ProfileCurveGeometry> curveGeometry,
            OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
            BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, referenceProfile, vOffset, new TransitionDefinition(),
                    curveGeometry, truncateOption, constrainedPointEntity2dFactory) {
            // Slot 4 is filled from vcParameter and from radius; ConstructTarget reads a VC
            // parameter only for a parabola and a radius only for an arc.
            if (vcParameter != null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, vcParameter.ShallowCopy());
            }

            if (radius != null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, radius.ShallowCopy());
            }

            if (endPoint != null) {
                AddEntry((uint)EntryTag.Endpoint, endPoint.ShallowCopy());
            }

            if (backSnapPoint != null) {
                AddEntry((uint)EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy());
            }

            m_solutionSelection = transitionSolution;
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Point the curve must end at, read from slot 5; null when that slot is empty.
        /// </summary>
        public virtual PointEntry EndPoint {
            get { return GetEntry((uint)EntryTag.Endpoint) as PointEntry; }
        }

        /// <summary>
        /// Slot 4 read as a point; null unless slot 4 holds a PointEntry.
        /// </summary>
        public virtual PointEntry ThruPoint {
            get { return GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint) as PointEntry; }
        }

        /// <summary>
        /// Exposes the selection entry object itself; assigning replaces the reference without
        /// adding an entry or rebuilding geometry.
        /// </summary>
        public OptionEntry<SolutionSelection> SolutionSelect {
            get { return m_solutionSelection; }
            set { m_solutionSelection = value; }
        }

        public virtual VerticalCurveParameterEntry VCParameter {
            get { return GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint) as VerticalCurveParameterEntry; }
        }

        public virtual RadiusEntry Radius {
            get { return GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint) as RadiusEntry; }
        }

        public virtual SlopeEntry EndGrade {
            get { return GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint) as SlopeEntry; }
        }

        /// <summary>
        /// Also read from slot 4. The explicit type checks keep a VC parameter or radius entry from
        /// being reported as a length, so those entries do not fall into ConstructTarget's length
        /// branch.
        /// </summary>
        public virtual DistanceEntry Length {
            get { 
                Entry entry = GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint);
                if (entry is VerticalCurveParameterEntry || entry is RadiusEntry) return null;
                return entry as DistanceEntry; 
            }
        }

        /// <summary>
        /// Slot 6; ConstructTarget uses the rule of its point element to pick one segment of a
        /// complex back profile.
        /// </summary>
        public PointEntry BackComponentSnapPoint {
            get { return GetEntry((uint)EntryTag.BackComponentSnapPoint) as PointEntry; }
        }

        /// <summary>
        /// True only when the target has valid geometry and the stored end point coincides with
        /// that geometry's start point rather than its end point.
        /// </summary>
        public bool IsReversed {
            get {
                return (TargetProfileEntity.State == State.Valid && ComparisonHelpers.PointsNearEqual(EndPoint.Value, TargetProfileEntity.BaseGeometry.StartPoint.Coordinates));
            }
        }

        /// <summary>
        /// Keeps slot 6 in step with the argument. It adds a copy when the slot is empty, removes
        /// the entry when null is passed, and replaces it when a different instance is given.
        /// Passing the same instance, or passing null to an empty slot, changes nothing.
        /// </summary>
        public void SetBackComponentSnapPoint(PointEntry point) {
            Entry entry = GetEntry((uint)EntryTag.BackComponentSnapPoint);
            if (entry == null && point != null) {
                AddEntry((uint)EntryTag.BackComponentSnapPoint, point.ShallowCopy());
            }
            else if (entry != null && point == null) {
                RemoveEntry((uint)EntryTag.BackComponentSnapPoint, entry);
            }
            else if (entry != null && point != null && BackComponentSnapPoint != point) {
                ReplaceEntry((uint)EntryTag.BackComponentSnapPoint, BackComponentSnapPoint, point.ShallowCopy());
            }
        }

        /// <summary>
        /// Returns the curve's slope at whichever end has the same X as the stored end point,
        /// within 0.001. For example, a curve from X 100 to 300 with the end point at X 300.0004
        /// gives its end slope, and at X 100 its start slope. Returns 0 with no usable curve, when
        /// neither end matches, or when the curve is neither a parabola nor an arc.
        /// </summary>
        public double GetEndGrade() {
            ProfileElement curve = GetCurveGeometry();
            double endGrade = 0;
            if (curve != null) {
                if (Math.Abs(EndPoint.Value.X - curve.EndPoint.Coordinates.X) < 0.001 ) {
                    endGrade = curve is ProfileParabola ? (curve as ProfileParabola).EndSlope : 
                               curve is ProfileCircularArc ? (curve as ProfileCircularArc).EndSlope : 0;
                }
                else if (Math.Abs(EndPoint.Value.X - curve.StartPoint.Coordinates.X) < 0.001 ) {
                    endGrade = curve is ProfileParabola ? (curve as ProfileParabola).StartSlope : 
                               curve is ProfileCircularArc ? (curve as ProfileCircularArc).StartSlope : 0;
                }
            }

            return endGrade;
        } 

        /// <summary>
        /// Horizontal projected length of the built curve, or 0 when the target is invalid or
        /// complex.
        /// </summary>
        public double GetLength() {
            ProfileElement curve = GetCurveGeometry();
            double length = 0;
            if (curve != null) {
                length = curve.ProjectedLength;
            }

            return length;
        }


        /// <summary>
        /// For a parabola this is 1/(2·coefficient), so a coefficient of 0.0005 gives 1000; that
        /// inverts the 0.5/radius used in CalculateParabolaByVcParameter and keeps the
        /// coefficient's sign. For an arc it is the radius, and otherwise 0.
        /// </summary>
        public double GetVCP() {
            ProfileElement profile = GetCurveGeometry();
            double vcp = 0;
            if (profile != null) {
                vcp = profile is ProfileParabola ? 1 / (2 * (profile as ProfileParabola).Coefficient) : 
                      profile is ProfileCircularArc ? (profile as ProfileCircularArc).Radius : 0;
            }

            return vcp;
        }

        /// <summary>
        /// Radius only when the built curve is a circular arc; parabolas and invalid or complex
        /// targets give 0.
        /// </summary>
        public double GetRadius() {
            ProfileCircularArc circArc = GetCurveGeometry() as ProfileCircularArc;
            double radius = 0;
            if (circArc != null) {
                radius = circArc.Radius;
            }

            return radius;
        }

        /// <summary>
        /// Returns the target's geometry only when it is valid and a single element. A
        /// LinearComplex, an invalid target, or a base geometry that is not a ProfileElement all
        /// give null, so each Get helper above then falls back to 0.
        /// </summary>
        public ProfileElement GetCurveGeometry() {
            if (TargetProfileEntity.State == State.Valid) {
                LinearElement baseGeometry = TargetProfileEntity.BaseGeometry;
                if (!(baseGeometry is LinearComplex)) {
                    return baseGeometry as ProfileElement;
                }
            }

            return null;
        }

        /// <summary>
        /// Adds a copy when slot 5 is empty. Otherwise it replaces the stored entry, unless the
        /// same instance is passed again. The caller's object itself is not stored.
        /// </summary>
        public void SetEndPoint(PointEntry pnt) {
            if (GetEntry((uint)EntryTag.Endpoint) == null) {
                AddEntry((uint)EntryTag.Endpoint, pnt.ShallowCopy());
            }
            else if (EndPoint != pnt) {
                ReplaceEntry((uint)EntryTag.Endpoint, EndPoint, pnt.ShallowCopy());
            }
        }

        /// <summary>
        /// Replaces whatever slot 4 holds, of any entry type, with a copy of the point, so setting
        /// a thru point discards a stored VC parameter, radius, grade or length.
        /// </summary>
        public void SetThruPoint(PointEntry pnt) {
            Entry entry = GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint);
            if (entry == null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, pnt.ShallowCopy());
            }
            else if (entry != pnt) {
                ReplaceEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, entry, pnt.ShallowCopy());
            }
        }

        /// <summary>
        /// Follows the same replace-anything rule for slot 4 as SetThruPoint.
        /// </summary>
        public void SetEndGrade(SlopeEntry endGrade) {
            Entry entry = GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint);
            if (entry == null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, endGrade.ShallowCopy());
            }
            else if (entry != endGrade) {
                ReplaceEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, entry, endGrade.ShallowCopy());
            }
        }

        /// <summary>
        /// Unlike the point and grade setters, a null argument with a filled slot 4 removes the
        /// entry, naming the current VCParameter as the entry to remove.
        /// </summary>
        public void SetVCParameter(VerticalCurveParameterEntry vcParamater) {
            Entry entry = GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint);
            if (entry == null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, vcParamater.ShallowCopy());
            }
            else if (vcParamater == null) {
                RemoveEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, VCParameter);
            }
            else if (entry != vcParamater) {
                ReplaceEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, entry, vcParamater.ShallowCopy());
            }
        }

        /// <summary>
        /// Same pattern as SetVCParameter, except that the removal names the current Radius.
        /// </summary>
        public void SetRadius(RadiusEntry radius) {
            Entry entry = GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint);
            if (entry == null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, radius.ShallowCopy());
            }
            else if (radius == null) {
                RemoveEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, Radius);
            }
            else if (entry != radius) {
                ReplaceEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, entry, radius.ShallowCopy());
            }
        }

        /// <summary>
        /// Follows the replace-anything rule; once a length is stored, ConstructTarget gives it
        /// priority over every other driving value.
        /// </summary>
        public void SetLength(DistanceEntry length) {
            Entry entry = GetEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint);
            if (entry == null) {
                AddEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, length.ShallowCopy());
            }
            else if (entry != length) {
                ReplaceEntry((uint)EntryTag.VCParameterEndGradeLengthThrupoint, entry, length.ShallowCopy());
            }
        }

        /// <summary>
        /// Builds a curve tangent to the back element whose other end lies length units before
        /// endPoint in X (One or Three) or after it (Two or Four), then keeps the arc matching
        /// solSelect. For example, with endPoint.X 500, length 100 and selection One, the virtual
        /// end sits at X 400 on the extended back element.
        /// </summary>
        public ProfileElement CalculateProfileCurveByLength(ProfileCurveGeometry curveGeometry, ProfileElement baseElement, DPoint3d endPoint, double length, ProfileCurveToElementRule.SolutionSelection solSelect) {
            // The back element is extended first, so points at endPoint.X ± length can be
            // evaluated even when they fall beyond its original ends.
            ProfileElement extendedEl = Helpers.ExtendElement(baseElement) as ProfileElement;
            // The parabola case needs no solution filtering: the signed offset alone picks the
            // side, and the thru point is taken on the extended element.
            Func<double, ProfileElement> parabolaTangentThrough = (double _length) =>
                ProfileParabolaConstructor.CreateTangentParabolaByThruPoint(extendedEl, extendedEl.GetPointAtX(endPoint.X + _length).Coordinates, endPoint);

            //solution one or three, arc to the left.
            if (solSelect == SolutionSelection.One || solSelect == SolutionSelection.Three) {
                if (curveGeometry == ProfileCurveGeometry.ParabolaPerVcParameter) {
                    return parabolaTangentThrough(-length);
                }

                //solution one or three
                DPoint3d virtualEnd = new DPoint3d(endPoint.X - length, extendedEl.GetYAtX(endPoint.X - length));
                ProfileCircularArc[] arcs = ProfileCircularArcConstructor.CreateTangentCircularArc(extendedEl, virtualEnd, endPoint);
                if (arcs == null || arcs.Length == 0)
                    return null;
                else
                    foreach (ProfileCircularArc arc in arcs) {
                        // The first arc whose side and curvature sign match solSelect wins; if
                        // none matches, the result is null.
                        if (DetermineSolutionType(arc, endPoint) == solSelect) return arc;
                    }
                return null;
            }
            else { // solSelect == 2 or 4, arc to the right

                if (curveGeometry == ProfileCurveGeometry.ParabolaPerVcParameter) {
                    return parabolaTangentThrough(length);
                }

                //solution two or four
                DPoint3d virtualEnd = new DPoint3d(endPoint.X + length, extendedEl.GetYAtX(endPoint.X + length));
                // This branch passes the extended element, as the left branch does.
                ProfileCircularArc[] arcs = ProfileCircularArcConstructor.CreateTangentCircularArc(extendedEl, virtualEnd, endPoint);
                if (arcs == null || arcs.Length == 0)
                    return null;
                else
                    foreach (ProfileCircularArc arc in arcs) {
                        if (DetermineSolutionType(arc, endPoint) == solSelect) return arc;
                    }
                return null;
            }
        }

        /// <summary>
        /// Builds a curve tangent to the back element that reaches endPoint with slope endGrade. A
        /// parabola is solved directly from the point-and-grade pair. Arcs are found as tangent to
        /// both the back element and a virtual line through endPoint at that grade.
        /// </summary>
        public ProfileElement CalculateProfileCurveByEndGrade(ProfileCurveGeometry curveGeometry, ProfileElement baseElement, DPoint3d endPoint, double endGrade) {
            ProfileElement curve = null;
            if (curveGeometry == ProfileCurveGeometry.ParabolaPerVcParameter) { //Parabola
                var slopeAndPoint = new ProfileParabolaConstructor.PointAndGrade() {
                    Grade = endGrade,
                    Point = new DPoint2d(endPoint)
                };

                return ProfileParabolaConstructor.CalculateTangentParabola(baseElement, slopeAndPoint);
            }

            ProfileCircularArc[] arcs = null;
            // Virtual line through endPoint with grade endGrade; the arc constructor treats it as
            // the second element the arc must touch at endPoint.
            ProfileLine virtualElement = new ProfileLine(endPoint, endGrade, -1e+06);
            arcs = ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByPoint(baseElement, virtualElement, endPoint);

            if (arcs == null || arcs.Length == 0) return null;

            // Keeps an arc only if it ends within 0.001 of endPoint and sweeps less than a half
            // turn. When several arcs qualify, the last one in the array is returned.
            for (int i = 0; i < arcs.Length; i++) {
                if (arcs[i].EndPoint.Coordinates.DistanceXY(endPoint) < 0.001 && Math.Abs(arcs[i].SweepAngle) < Math.PI) {
                    curve = arcs[i];
                }
            }

            return curve;
        }

        /// <summary>
        /// Classifies a curve by side and bend. The far end is whichever end is not near endPoint;
        /// a far end at lower X means One or Three, otherwise Two or Four. A positive curvature
        /// value picks Three or Four, where a parabola uses its coefficient and an arc its negated
        /// radius. For example, an arc of radius 500 whose far end lies left of endPoint gives
        /// -500, hence One.
        /// </summary>
        public SolutionSelection DetermineSolutionType(ProfileElement profileEl, DPoint3d endPoint) {
            ProfileParabola parabola = profileEl as ProfileParabola;
            ProfileCircularArc circArc = profileEl as ProfileCircularArc;
            double curveVal = parabola != null ? parabola.Coefficient : -circArc.Radius;

            DPoint3d startPnt = ComparisonHelpers.PointsNearEqual(profileEl.StartPoint.Coordinates, endPoint) ? profileEl.EndPoint.Coordinates : profileEl.StartPoint.Coordinates;
            if (startPnt.X < endPoint.X) { //first or third solution
                return curveVal > 0 ? SolutionSelection.Three : SolutionSelection.One;
            }
            else {  // second or fourth solution
                return curveVal > 0 ? SolutionSelection.Four : SolutionSelection.Two;
            }
        }

        /// <summary>
        /// Builds a parabola with the given VC parameter, tangent to the back element and ending at
        /// endPoint. One and Two use a negative parameter and Three and Four a positive one,
        /// matching the coefficient sign that DetermineSolutionType reads. One and Three keep a
        /// solution whose tangent point lies left of endPoint; Two and Four keep one on the right.
        /// </summary>
        public ProfileElement CalculateParabolaByVcParameter(ProfileElement baseElement, DPoint3d endPoint, double vcParameter, SolutionSelection solSelect) {
            Func<double, ProfileElement> firstSol = (radius) => {
                var solutions = ProfileParabolaConstructor.CalculateTangentParabola(baseElement, endPoint, radius);
                var appropriate = solutions.Where((solution) => solution.TangentPoint.X < endPoint.X);
                var count = appropriate.Count();
                if (!appropriate.Any()) return null;

                // The first qualifying solution is used. Its summit becomes the parabola's
                // reference point, and the back and forward X lengths are measured from it to the
                // tangent point and to endPoint.
                var appropriateSolution = appropriate.First();
                var summit = new DPoint3d(appropriateSolution.Summit);
                double xLength_back = appropriateSolution.TangentPoint.X - appropriateSolution.Summit.X;
                double xLength_forward = endPoint.X - appropriateSolution.Summit.X;
                // With coefficient = 0.5/radius, vcParameter 1000 with selection One gives radius
                // -1000 and coefficient -0.0005, which GetVCP turns back into -1000.
                double coefficient = 0.5 / radius;

                return new ProfileParabola(summit, coefficient, xLength_back, xLength_forward);
            };

            Func<double, ProfileElement> secondSol = (radius) => {
                var solutions = ProfileParabolaConstructor.CalculateTangentParabola(baseElement, endPoint, radius);
                var appropriate = solutions.Where((solution) => endPoint.X < solution.TangentPoint.X);
                var count = appropriate.Count();
                if (!appropriate.Any()) return null;

                var appropriateSolution = appropriate.First();
                var summit = new DPoint3d(appropriateSolution.Summit);
                // Here endPoint is the left end, so the back length runs to endPoint and the
                // forward length to the tangent point.
                double xLength_back = endPoint.X - appropriateSolution.Summit.X;
                double xLength_forward = appropriateSolution.TangentPoint.X - appropriateSolution.Summit.X;
                double coefficient = 0.5 / radius;

                return new ProfileParabola(summit, coefficient, xLength_back, xLength_forward);
            };

            switch (solSelect) {
                case SolutionSelection.One:
                    return firstSol(-vcParameter);
                case SolutionSelection.Two:
                    return secondSol(-vcParameter);
                case SolutionSelection.Three:
                    return firstSol(vcParameter);
                case SolutionSelection.Four:
                    return secondSol(vcParameter);
                // Any other selection value produces no curve, which ConstructTarget reports as an
                // error on the constrained point.
                default:
                    return null;
            }

        }

        /// <summary>
        /// Asks for arcs of the given radius that are tangent to the back element and pass through
        /// endPoint, passing endPoint as both points. Returns the first arc whose
        /// DetermineSolutionType matches solSelect, or null if none does.
        /// </summary>
        public ProfileElement CalculateCircularArcByRadius(ProfileElement baseElement, DPoint3d endPoint, double radius, SolutionSelection solSelect) {
            var arcs = ProfileCircularArcConstructor.CreateTangentCircularArc(baseElement, endPoint, endPoint, radius);
            var appropiate = arcs.Where((ProfileCircularArc arc) => DetermineSolutionType(arc, endPoint) == solSelect);
            if (!appropiate.Any()) return null;

            return appropiate.First();
        }

        /// <summary>
        /// Builds a curve tangent to the back element, through thruPoint and ending at endPoint. A
        /// single candidate is taken as is. With two candidates, it picks the first parabola whose
        /// height at thruPoint.X is within 0.1 of thruPoint.Y, or the first arc ending near
        /// endPoint. More than two candidates, or two that both fail the test, give null.
        /// </summary>
        public ProfileElement CalculateProfileCurveByThruPoint(ProfileCurveGeometry curveGeometry, ProfileElement baseElement, DPoint3d endPoint, DPoint3d thruPoint) {
            ProfileElement curve = null;
            if (curveGeometry == ProfileCurveGeometry.ParabolaPerVcParameter) { //Parabola
                var parabolas = ProfileParabolaConstructor.CreateTangentParabolaArrayByThruPoint(baseElement, thruPoint, endPoint);
                if (parabolas == null || parabolas.Length == 0) return null;

                if (parabolas.Length == 1) {
                    curve = parabolas[0];
                }
                else if (parabolas.Length == 2) {
                    if (Math.Abs(parabolas[0].GetYAtX(thruPoint.X) - thruPoint.Y) < 0.1
                       ) {
                        curve = parabolas[0];
                    }
                    else if (Math.Abs(parabolas[1].GetYAtX(thruPoint.X) - thruPoint.Y) < 0.1
                           ) {
                        curve = parabolas[1];
                    }
                }

                return curve;
            }
            else { //Arc
                var arcs = ProfileCircularArcConstructor.CreateTangentCircularArc(baseElement, thruPoint, endPoint);
                if (arcs == null || arcs.Length == 0) return null;

                if (arcs.Length == 1) {
                    curve = arcs[0];
                }
                else if (arcs.Length == 2) {
                    if (ComparisonHelpers.PointsNearEqual(arcs[0].EndPoint.Coordinates, endPoint)
                       ) {
                        curve = arcs[0];
                    }
                    else if (ComparisonHelpers.PointsNearEqual(arcs[1].EndPoint.Coordinates, endPoint)
                           ) {
                        curve = arcs[1];
                    }
                }

                return curve;
            }
        }

        /// <summary>
        /// After evaluation, keeps the rule for extending or trimming the back element in step with
        /// the current geometry. Nothing happens without an object tracker or with an invalid
        /// target. A new or changed rule is persisted; when no rule is needed any more, the old one
        /// is marked for deletion and persisted.
        /// </summary>
        protected override void OnPostEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents) {
            if (objectSpace == null)
                return;

            if (TargetProfileEntity.State != State.Valid)
                return;

            IntervalMarkerDefinitionRuleInterest oldBackIntervalMarkerDefRule = BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;
            IntervalMarkerDefinitionRuleInterest backExtendTrim = SetBackElementExtendOrTrimRuleInterest();
            if (backExtendTrim != null && backExtendTrim != oldBackIntervalMarkerDefRule) {
                objectSpace.PersistChanges(backExtendTrim.GetRule());
            }

            if (backExtendTrim == null && oldBackIntervalMarkerDefRule != null) {
                objectSpace.MarkForDeletion(oldBackIntervalMarkerDefRule);
                objectSpace.PersistChanges(oldBackIntervalMarkerDefRule);
            }
        }

        /// <summary>
        /// Returns null without a back profile. Otherwise it picks the back element, applies the
        /// offset and chooses a calculation by the driving value present. It then fixes the curve's
        /// direction, the solution selection and the constrained point.
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange) {
            if (BackProfileEntity == null) {
                return null;
            }

            ProfileElement backElement = BackProfileEntity.BaseProfileGeometry;
            ProfileElement resultElement = null;
            DPoint3d endPoint = DPoint3d.Zero;
            DPoint3d thruPoint = DPoint3d.Zero;

            // With a snap point on a complex back profile, the curve is fitted to one segment. The
            // snap point's rule gives the segment tag, and, if that segment is itself complex, the
            // index of its sub-element.
            if (BackComponentSnapPoint != null && BackProfileEntity.BaseProfileGeometry is ProfileComplex) {
                Pnt2dToLinElemPositionRule pntToLinRule =
                    BackComponentSnapPoint.PointElement.GeometricRule as Pnt2dToLinElemPositionRule;
                if (pntToLinRule != null) {
                    backElement = BackElement.GetGeometry(pntToLinRule.SegmentTag) as ProfileElement;
                    if (backElement is ProfileComplex) {
                        backElement = (backElement as ProfileComplex).GetSubProfileElements()[
                            pntToLinRule.SegmentIndex];
                    }
                }
            }

            // A nonzero back offset makes the curve tangent to an offset copy of the back element
            // rather than the element itself.
            if (BackOffset.Value != 0) {
                backElement = backElement.GetOffsetProfile(BackOffset.Value);
            }

            // A missing end or thru point stays at DPoint3d.Zero, so the calculations still
            // receive a point.
            if (EndPoint != null) {
                endPoint = EndPoint.Value;
            }

            if (ThruPoint != null) {
                thruPoint = ThruPoint.Value;
            }

            // Priority runs: length, then end grade, then VC parameter for a parabola, then radius
            // for an arc. Every other case uses the thru point, including a parabola with only a
            // radius or an arc with only a VC parameter.
            if (Length != null) {
                resultElement = CalculateProfileCurveByLength(CurveGeometry.Value, backElement, endPoint, Length.Value, m_solutionSelection.Value);
            }
            else if (EndGrade != null) {
                resultElement = CalculateProfileCurveByEndGrade(CurveGeometry.Value, backElement, endPoint, EndGrade.Value);
            }
            else if (CurveGeometry.Value == ProfileCurveGeometry.ParabolaPerVcParameter && VCParameter != null) {
                resultElement = CalculateParabolaByVcParameter(backElement, endPoint, VCParameter.Value, m_solutionSelection.Value);
            }
            else if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle && Radius != null) {
                resultElement = CalculateCircularArcByRadius(backElement, endPoint, Radius.Value, m_solutionSelection.Value);
            }
            else {
                resultElement = CalculateProfileCurveByThruPoint(CurveGeometry.Value, backElement, endPoint, thruPoint);
            }

            if (resultElement != null) {
                ProfileCircularArc resultArc = resultElement as ProfileCircularArc;
                ProfileParabola resultParabola = resultElement as ProfileParabola;
                // Results running right to left are flipped so that start X is never greater than
                // end X. Arcs are rebuilt with swapped ends and negated sweep; parabolas are
                // reversed in place.
                if (resultElement.EndPoint.Coordinates.X < resultElement.StartPoint.Coordinates.X) { //reverse
                    if (resultArc != null) {
                        resultElement = ProfileCircularArc.Create1(resultElement.EndPoint.Coordinates,
                            resultElement.StartPoint.Coordinates, resultArc.Radius,
                            -resultArc.SweepAngle);
                    }
                    if (resultParabola != null) {
                        (resultElement as IReversible).Reverse();
                    }
                }
                // Derives the selection from the result when the curve was driven neither by
                // length nor by its own parameter (VC parameter for a parabola, radius for an
                // arc). The length, VC parameter and radius cases keep the selection they were
                // built from.
                if (CurveGeometry.Value == ProfileCurveGeometry.ParabolaPerVcParameter && VCParameter == null ||
                    CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle && Radius == null) {
                    if (Length == null) m_solutionSelection.Value = DetermineSolutionType(resultElement, endPoint);
                }
                double crvValue;
                resultArc = resultElement as ProfileCircularArc;
                resultParabola = resultElement as ProfileParabola;

                if (resultArc == null) {
                    crvValue = resultParabola.Coefficient;
                }
                else {
                    crvValue = resultArc.Radius;
                }

                // Both ends are projected perpendicular onto the back element. The end with the
                // smaller absolute offset becomes the constrained point, and a tie picks the end
                // point.
                var virtualElementStartPoint = backElement.ProjectPointOnPerpendicular(resultElement.StartPoint.Coordinates);
                if (Math.Abs(backElement.ProjectPointOnPerpendicular(resultElement.EndPoint.Coordinates).Offset) > Math.Abs(virtualElementStartPoint.Offset)) {
                    ConstrainedPoint.SetCoordinates(resultElement.StartPoint.Coordinates);
                }
                else
                {
                    ConstrainedPoint.SetCoordinates(resultElement.EndPoint.Coordinates);
                }
            }
            else {
                // Point could not be computed
                ConstrainedPoint.SetError();
            }

            return resultElement;
        }

        /// <summary>
        /// Keys of the entry slots; slot 4 is shared by every driving value.
        /// </summary>
        public enum EntryTag {
            VCParameterEndGradeLengthThrupoint = 4,

            Endpoint = 5,

            BackComponentSnapPoint = 6
        }

        /// <summary>
        /// The four tangent solutions: One and Two have a negative curvature value, Three and Four
        /// a positive one; One and Three lie left of the end point, Two and Four to its right.
        /// </summary>
        public enum SolutionSelection {
            One = 1,
            Two,
            Three,
            Four
        }
    }
}
