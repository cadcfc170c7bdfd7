/*
 * Builds a profile line that runs from a given end point to a back profile element, which may be a
 * line, a circular arc or a parabola, and reports the point where the two meet. The inputs are
 * entries kept in tagged slots. The EndPointSlope slot holds either an end point or a slope. The
 * LengthSlopeThru slot holds a length, a delta slope, a thru point or a signed delta X, and the
 * type of entry in that slot decides how the line is solved. ConstructTarget picks and prepares
 * the back element, then hands it to the solver for its type. Each solver finds the joining point,
 * writes it to ConstrainedPoint or marks an error, and returns the line. m_solutionSelection
 * chooses between the two sides of the end point, and the line solver writes back into it.
 */
using System;
using System.Linq;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class ProfileLineToElementRule : ProfileByElementRule
        {
        #region Fields

        /// <summary>
        /// Starts as Back, but every public constructor replaces it with the caller's option
        /// object. That object is stored as passed, not as a ShallowCopy like the other entries,
        /// and it is never put in an entry slot.
        /// </summary>
        private OptionEntry<SolutionSelection> m_solutionSelection = new OptionEntry<SolutionSelection>(SolutionSelection.Back);

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Leaves every entry slot empty and builds no geometry, so nothing here can be solved
        /// until entries are set.
        /// </summary>
        protected ProfileLineToElementRule ()
                    :
                base ()
            { }

        /// <summary>
        /// Gives code inside the assembly a way to reach the protected parameterless constructor.
        /// </summary>
        internal static ProfileLineToElementRule Create ()
            {
            return new ProfileLineToElementRule ();
            }

        /// <summary>
        /// Slope-and-length form: the slope goes into the EndPointSlope slot in place of an end
        /// point. Only the arc and parabola solvers read a slope, and both then use Length to size
        /// the line. A null input leaves its slot empty. CreateGeometry runs last because the
        /// solvers read the slots filled above.
        /// </summary>
        public ProfileLineToElementRule (CivilModel civilModel, ProfileEntity referenceProfile, DeltaZEntry vOffset,
                                         SlopeEntry slope, DistanceEntry length, PointEntry backSnapPoint,
                                         OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                         OptionEntry<SolutionSelection> solutionSolution,
                                         BaseProfileEntityFactory factory,
                                         IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
                    :
                base (civilModel, referenceProfile, vOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
            {
            // Line Definition end point and slope
            if (slope != null)
                AddEntry ((int) EntryTag.EndPointSlope, slope.ShallowCopy ());

            if (length != null)
                AddEntry ((int) EntryTag.LengthSlopeThru, length.ShallowCopy ());

            m_solutionSelection = solutionSolution;

            if (backSnapPoint != null)
                AddEntry ((int) EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy ());

            CreateGeometry (factory, false);
            }

        /// <summary>
        /// End-point-and-length form: the joining point is found a horizontal distance of |length|
        /// from the end point, on the side chosen by the solution selection.
        /// </summary>
        public ProfileLineToElementRule (CivilModel civilModel, ProfileEntity referenceProfile, DeltaZEntry vOffset,
                                         PointEntry endPoint, DistanceEntry length, PointEntry backSnapPoint,
                                         OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                         OptionEntry<SolutionSelection> solutionSolution,
                                         BaseProfileEntityFactory factory,
                                         IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
                    :
                base (civilModel, referenceProfile, vOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
            {
            // Line Definition end point and slope
            if (endPoint != null)
                AddEntry ((int) EntryTag.EndPointSlope, endPoint.ShallowCopy ());

            if (length != null)
                AddEntry ((int) EntryTag.LengthSlopeThru, length.ShallowCopy ());

            m_solutionSelection = solutionSolution;

            if (backSnapPoint != null)
                AddEntry ((int) EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy ());

            CreateGeometry (factory, false);
            }

        /// <summary>
        /// End-point-and-delta-slope form: the new line's slope is tied to the back element's slope
        /// by the delta. The delta shares the LengthSlopeThru slot with length and thru point, so
        /// only one of them can be set at a time.
        /// </summary>
        public ProfileLineToElementRule (CivilModel civilModel, ProfileEntity referenceProfile, DeltaZEntry vOffset,
                                         PointEntry endPoint, SlopeEntry deltaSlope, PointEntry backSnapPoint,
                                         OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                         OptionEntry<SolutionSelection> solutionSolution,
                                         BaseProfileEntityFactory factory,
                                         IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
                    :
                base (civilModel, referenceProfile, vOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
            {
            // Line Definition end point and slope
            if (endPoint != null)
                AddEntry ((int) EntryTag.EndPointSlope, endPoint.ShallowCopy ());

            if (deltaSlope != null)
                AddEntry ((int) EntryTag.LengthSlopeThru, deltaSlope.ShallowCopy ());

            m_solutionSelection = solutionSolution;

            if (backSnapPoint != null)
                AddEntry ((int) EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy ());

            CreateGeometry (factory, false);
            }

        /// <summary>
        /// End-point-and-thru-point form: the line is aimed from the end point through the thru
        /// point until it meets the back element.
        /// </summary>
        public ProfileLineToElementRule (CivilModel civilModel, ProfileEntity referenceProfile, DeltaZEntry vOffset,
                                         PointEntry endPoint, PointEntry thruPoint, PointEntry backSnapPoint,
                                         OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                         OptionEntry<SolutionSelection> solutionSolution,
                                         BaseProfileEntityFactory factory,
                                         IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
                    :
                       base(civilModel, referenceProfile, vOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
            {
            // Line Definition end point and slope
            if (endPoint != null)
                AddEntry ((int) EntryTag.EndPointSlope, endPoint.ShallowCopy ());

            if (thruPoint != null)
                AddEntry ((int) EntryTag.LengthSlopeThru, thruPoint.ShallowCopy ());

            m_solutionSelection = solutionSolution;

            if (backSnapPoint != null)
                AddEntry ((int) EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy ());

            CreateGeometry (factory, false);
            }

        #endregion Constructors

        #region Public Properties and Methods

        /// <summary>
        /// Returns null when the EndPointSlope slot holds a slope instead of a point.
        /// </summary>
        public PointEntry EndPoint
            { get { return EndPointOrSlopeEntry as PointEntry; } }

        /// <summary>
        /// ThruPoint, DeltaSlope and Length all read the same slot, and each is null unless the
        /// stored entry is of its own type. A solver uses this to tell which mode is active.
        /// </summary>
        public PointEntry ThruPoint
            { get { return GetEntry ((int) EntryTag.LengthSlopeThru) as PointEntry; } }

        public SlopeEntry DeltaSlope
            { get { return GetEntry ((int) EntryTag.LengthSlopeThru) as SlopeEntry; } }

        public DistanceEntry Length
            { get { return GetEntry ((int) EntryTag.LengthSlopeThru) as DistanceEntry; } }

        public SlopeEntry Slope
            { get { return EndPointOrSlopeEntry as SlopeEntry; } }

        /// <summary>
        /// The getter returns the stored object itself, so setting its Value also changes what the
        /// solvers read.
        /// </summary>
        public OptionEntry<SolutionSelection> SolutionSelect
            {
            get { return  m_solutionSelection; }
            set { m_solutionSelection = value; }
            }

        public PointEntry BackComponentSnapPoint
            { get { return GetEntry ((int) EntryTag.BackComponentSnapPoint) as PointEntry; } }

        /// <summary>
        /// Adds the snap point if none is stored and removes the stored one when null is passed.
        /// Otherwise it replaces the stored entry with a shallow copy of the new one. Passing the
        /// entry that is already stored, or null when nothing is stored, changes nothing.
        /// </summary>
        public void SetBackComponentSnapPoint(PointEntry point)
            {
            Entry entry = GetEntry((int)EntryTag.BackComponentSnapPoint);

            if (entry == null && point != null)
                {
                AddEntry((int)EntryTag.BackComponentSnapPoint, point.ShallowCopy());
                return;
                }

            if (entry != null && point == null)
                {
                RemoveEntry((int)EntryTag.BackComponentSnapPoint, entry);
                return;
                }

            if (entry != null && point != null && BackComponentSnapPoint != point)
                ReplaceEntry((int)EntryTag.BackComponentSnapPoint, BackComponentSnapPoint, point.ShallowCopy());
            }

        /// <summary>
        /// Returns 0 unless the target is valid and is a plain ProfileLine. It reports
        /// ProjectedLength, not the sloped length.
        /// </summary>
        public double GetLength()
            {
            double length = 0;
            var profileLine = GetLineGeometry();
            if (profileLine != null)
                length = profileLine.ProjectedLength;
            return length;
            }

        /// <summary>
        /// Against a back line this is the difference between the two slopes. Example: line slope
        /// 0.03 and back slope -0.01 give 0.04. Against a back parabola, the parabola's slope is
        /// taken at this line's start X. Any other back type gives 0.
        /// </summary>
        public double GetDeltaSlope()
            {
            double dDempSlope = 0;
            var profileLine = GetLineGeometry();
            ProfileLine backProfileLine = BackProfileEntity.BaseProfileGeometry as ProfileLine;
            if (profileLine != null && backProfileLine != null)
                dDempSlope = profileLine.Slope - backProfileLine.Slope;

            ProfileParabola backProfileParabola = BackProfileEntity.BaseProfileGeometry as ProfileParabola;
            if (profileLine != null && backProfileParabola != null)
                dDempSlope = profileLine.Slope - backProfileParabola.GetSlopeAtX(profileLine.StartPoint.Coordinates.X);

            return dDempSlope;
            }

        /// <summary>
        /// Returns 0 rather than failing when there is no line geometry.
        /// </summary>
        public double GetSlope()
            {
            var profileLine = GetLineGeometry();
            if (profileLine != null)
                return profileLine.Slope;
            return 0;
            }

        /// <summary>
        /// Returns null for an invalid target, for a complex target and for any target that is not
        /// a ProfileLine.
        /// </summary>
        public ProfileLine GetLineGeometry()
            {
            if (TargetProfileEntity.State == State.Valid)
                {
                LinearElement target = TargetProfileEntity.BaseGeometry;
                if (target is LinearComplex)
                    {
                    return null;
                    }
                else if (target is ProfileLine)
                    return target as ProfileLine;
                }
            return null;
            }

        /// <summary>
        /// Writing this slot discards whatever length, delta slope or delta X was there before,
        /// which switches the solve mode. The argument is dereferenced for its ShallowCopy, so it
        /// must not be null. Passing the entry already stored does nothing.
        /// </summary>
        public void SetThruPoint(PointEntry thruPoint)
            {
            Entry oldEntry = GetEntry((int) EntryTag.LengthSlopeThru);

            if (oldEntry == null)
                {
                AddEntry ((int) EntryTag.LengthSlopeThru, thruPoint.ShallowCopy ());
                return;
                }

            if (oldEntry == thruPoint)
                return;

            ReplaceEntry ((int) EntryTag.LengthSlopeThru, oldEntry, thruPoint.ShallowCopy ());
            }

        /// <summary>
        /// An end point takes the place of any stored slope, because both share the EndPointSlope
        /// slot. It follows the same add, keep or replace steps as SetThruPoint.
        /// </summary>
        public void SetEndPoint(PointEntry endPoint)
            {
            Entry oldEntry = GetEntry((int) EntryTag.EndPointSlope);

            if (oldEntry == null)
                {
                AddEntry ((int) EntryTag.EndPointSlope, endPoint.ShallowCopy ());
                return;
                }

            if (oldEntry == endPoint)
                return;

            ReplaceEntry ((int) EntryTag.EndPointSlope, oldEntry, endPoint.ShallowCopy ());
            }

        /// <summary>
        /// Storing a slope clears the end point, and ConstructFromLine and the other non-slope
        /// modes read EndPoint.Value.
        /// </summary>
        public void SetSlope(SlopeEntry slope)
            {
            Entry oldEntry = GetEntry((int)EntryTag.EndPointSlope);

            if (oldEntry == null)
                {
                AddEntry((int)EntryTag.EndPointSlope, slope.ShallowCopy());
                return;
                }

            if (oldEntry == slope)
                return;

            ReplaceEntry((int)EntryTag.EndPointSlope, oldEntry, slope.ShallowCopy());
            }

        /// <summary>
        /// Shares the LengthSlopeThru slot, so this also removes any stored length or thru point.
        /// </summary>
        public void SetDeltaSlope(SlopeEntry deltaSlope)
            {
            Entry oldEntry = GetEntry ((int) EntryTag.LengthSlopeThru);

            if (oldEntry == null)
                {
                AddEntry ((int) EntryTag.LengthSlopeThru, deltaSlope.ShallowCopy ());
                return;
                }

            if (oldEntry == deltaSlope)
                return;

            ReplaceEntry ((int) EntryTag.LengthSlopeThru, oldEntry, deltaSlope.ShallowCopy ());
            }

        /// <summary>
        /// Stores the signed distance in the LengthSlopeThru slot. Only the typed properties above
        /// decide which solver branch reads it.
        /// </summary>
        public void SetDeltaX(SignedDistanceEntry deltaX)
            {
            Entry oldEntry = GetEntry((int)EntryTag.LengthSlopeThru);

            if (oldEntry == null)
                {
                AddEntry((int)EntryTag.LengthSlopeThru, deltaX.ShallowCopy());
                return;
                }

            if (oldEntry == deltaX)
                return;

            ReplaceEntry((int)EntryTag.LengthSlopeThru, oldEntry, deltaX.ShallowCopy());
            }

        #endregion Public Properties and Methods

        #region Private Properties and Methods

        /// <summary>
        /// Holds either a PointEntry or a SlopeEntry. EndPoint and Slope cast it to tell which one
        /// it is.
        /// </summary>
        private Entry EndPointOrSlopeEntry
            { get { return GetEntry ((int) EntryTag.EndPointSlope); } }

        /// <summary>
        /// Solves against a back line using the end point, in length, delta slope or thru point
        /// mode. Any other mode is not handled here. Example for length mode: end X 100 and length
        /// 20 give x 120 for Back or 80 for Ahead, and the y value comes from the back line at that
        /// x.
        /// </summary>
        private ProfileElement ConstructFromLine (ProfileElement baseElement)
            {
            ProfileElement result = null;
            DPoint3d solution;

            DPoint3d endPoint = EndPoint.Value;

            if (Length != null)
                {
                double x = EndPoint.Value.X + System.Math.Abs (Length.Value);
                if (m_solutionSelection.Value == SolutionSelection.Ahead)
                    x = EndPoint.Value.X - System.Math.Abs (Length.Value);
                double y = (baseElement as ProfileLine).GetYAtX (x);

                solution = new DPoint3d (x, y, 0.0);
                }
            else if (DeltaSlope != null)
                {
                // The wanted slope is the back line's slope plus the delta. Example: 0.02 + 0.01
                // gives 0.03, so the helper line runs from (X-1000, Y-30) to (X+1000, Y+30) about
                // the end point. With a delta of 0 the lines are parallel and no element is built.
                double slopeSolution = (baseElement as ProfileLine).Slope + DeltaSlope.Value;
                DPoint3d thruStart = new DPoint3d (endPoint.X - 1000.0, endPoint.Y - 1000.0 * slopeSolution, 0.0);
                DPoint3d thruEnd = new DPoint3d (endPoint.X + 1000.0, endPoint.Y + 1000.0 * slopeSolution, 0.0);

                ProfileLine line = new ProfileLine (thruStart, thruEnd);

                LinearIntersectionCollection intersectionInfos = baseElement.Intersect (line);

                if (intersectionInfos.Count == 0)
                    return null;

                // Only the first intersection is used.
                solution = intersectionInfos.Item(0).PointOn1.Coordinates;
                }
            else
                {
                // Extends the end-point-to-thru-point line by 1,000,000 at its end, so the
                // intersection can lie well beyond the thru point.
                ProfileLine thruLine = new ProfileLine (endPoint, this.ThruPoint.Value);
                thruLine = thruLine.ExtendOrTrimEnd (1000000.0) as ProfileLine;
                // Only the first intersection is used; if the lines are parallel no element is built.
                LinearIntersectionCollection thruInfos = baseElement.Intersect (thruLine);

                if (thruInfos.Count == 0)
                    return null;

                solution = thruInfos.Item(0).PointOn1.Coordinates;
                }

            // The stored selection records the side the joining point fell on (Back for a larger
            // X), so a length solve keeps the side it was asked for.
            m_solutionSelection.Value = solution.X > endPoint.X ? SolutionSelection.Back : SolutionSelection.Ahead;

            // The line always runs toward increasing X, so the end point is its start when the
            // joining point lies at a larger X.
            if (solution.X > endPoint.X)
                result = new ProfileLine (endPoint, solution);
            else
                result = new ProfileLine (solution, endPoint);

            // The joining point is published through ConstrainedPoint so others can read where the
            // line meets the back element.
            if (result != null)
                ConstrainedPoint.SetCoordinates (solution);
            else
                ConstrainedPoint.SetError ();

            return result;
            }

        /// <summary>
        /// Solves against a back circular arc. Slope mode is checked first and returns early. The
        /// other modes need the end point and fall through to a shared step that builds the line
        /// and sets ConstrainedPoint.
        /// </summary>
        private ProfileElement ConstructFromCircularArc (ProfileCircularArc baseElement)
            {
            ProfileElement result = null;
            DPoint3d solution = Helper.UndefinedPoint;

            if (Slope != null)
                {
                // Finds where the extended arc has the given slope. In this mode Length.Value is
                // read without a check, so a length entry is expected alongside the slope. Back
                // gives a negative signed distance and Ahead a positive one.
                var pFP = (Helpers.ExtendElement(baseElement) as ProfileCircularArc).GetPointAtSlope(Slope.Value);
                if (pFP == null)
                    return null;
                var distanceFP = m_solutionSelection.Value == SolutionSelection.Back ? -Math.Abs(Length.Value) : Math.Abs(Length.Value);

                var pline_FP = new ProfileLine(pFP.Coordinates, Slope.Value, distanceFP);
                if (pline_FP == null)
                    return null;
                // A zero length would give a degenerate line, so no element is returned.
                if (pline_FP.Length == 0)
                    return null;
                // Here the joining point is the tangency point on the arc, not the end point. The
                // line is returned as built, without the X ordering below.
                ConstrainedPoint.SetCoordinates(pFP.Coordinates);
                return pline_FP;
                }

            var endPoint = EndPoint.Value;

            // With a zero delta the line is tangent to the arc through the end point. Of the
            // tangent points, the last one on the chosen side is kept: Ahead needs a smaller X and
            // Back a larger X. If none qualify the solution stays undefined and an error is set.
            if (DeltaSlope != null && DeltaSlope.Value == 0.0)
                {
                var pFPColl = baseElement.ProjectPointOnTangentAll(endPoint);
                if(pFPColl == null)
                    return null;
                foreach (LinearPoint pFP in pFPColl)
                    {
                    if (m_solutionSelection.Value == SolutionSelection.Ahead && pFP.Coordinates.X < endPoint.X ||
                       m_solutionSelection.Value == SolutionSelection.Back && pFP.Coordinates.X > endPoint.X)
                        solution = pFP.Coordinates;
                    }
                }
            else if (DeltaSlope != null)
                {
                // Search for a tangent line continuous to back tangent
                var startPnt = baseElement.StartPoint.Coordinates;
                // The first guess for the slope is the slope from the arc's point at its middle X
                // to the end point.
                var endPnt = baseElement.EndPoint.Coordinates;
                var middleX = 0.5 * (startPnt.X + endPnt.X);

                var middleTangentProfile = new ProfileLine(new DPoint3d(middleX, baseElement.GetYAtX(middleX)), endPoint);
                var slopeSoultion = middleTangentProfile.Slope;
                ProfileLine line;
                var deltaX = endPoint.X;
                var diff = 1.0;
                int iRequester = 0;
                // The slope is refined until the line through the end point meets the arc with a
                // slope that differs from the arc's slope there by the delta. The loop stops once
                // |diff| is at most 10E-5, which is 1e-4. Each pass moves the slope by diff/4, so
                // a diff of 0.02 lowers it by 0.005. After more than 1000 passes the solve returns
                // null.
                while (Math.Abs(diff) > 10E-5)
                    {
                    var thruStart = new DPoint3d (endPoint.X - 1000.0, endPoint.Y - 1000.0 * slopeSoultion, 0.0);
                    var thruEnd = new DPoint3d (endPoint.X + 1000.0, endPoint.Y + 1000.0 * slopeSoultion, 0.0);

                    line = new ProfileLine (thruStart, thruEnd);
                    var intersectionInfos = baseElement.Intersect (line);
                    if (iRequester > 1000)
                        return null;
                    // With two hits, the one whose X is closer to the end point's X is kept. If
                    // there is no hit, diff keeps its last value and the slope still moves.
                    if (intersectionInfos.Count == 2)
                        {
                        var dist0 = Math.Abs(intersectionInfos.Item(0).PointOn1.Coordinates.X - deltaX);
                        var dist1 = Math.Abs(intersectionInfos.Item(1).PointOn1.Coordinates.X - deltaX);
                        solution = intersectionInfos.Item(0).PointOn1.Coordinates;
                        if (dist1 < dist0)
                            solution = intersectionInfos.Item(1).PointOn1.Coordinates;
                        }
                    else if (intersectionInfos.Count == 1)
                        {
                        solution = intersectionInfos.Item(0).PointOn1.Coordinates;
                        }

                    if (intersectionInfos.Count != 0)
                        diff = (slopeSoultion - baseElement.GetSlopeAtX (solution.X)) - DeltaSlope.Value;

                    if (diff == 0 && iRequester == 0) // if slope of back line = delta slope = 0
                        diff = 0.1;

                    slopeSoultion -= diff/4.0;
                    ++iRequester;
                    }
                }
            else if (Length != null)
                {
                // The point is used only where the arc is defined at that x. Otherwise it stays
                // undefined and leads to an error.
                double x = endPoint.X + System.Math.Abs (Length.Value);
                if (m_solutionSelection.Value == SolutionSelection.Ahead)
                    x = endPoint.X - System.Math.Abs (Length.Value);

                if (baseElement.IsDefinedAtX (x))
                    {
                    solution = new DPoint3d (x, baseElement.GetYAtX (x), 0.0);
                    }
                }
            else
                {
                // Uses the nearest crossing of the extended thru line with the arc. Starting the
                // best distance at 1E6 means candidates farther away than that are never chosen.
                ProfileLine thruLine = new ProfileLine (endPoint, ThruPoint.Value);
                if (thruLine == null)
                    return null;
                thruLine = thruLine.ExtendOrTrimEnd(1000000.0) as ProfileLine;

                // look for intersection
                double distance = 1E6;
                var intersectionInfos = baseElement.Intersect (thruLine);
                // When the thru line misses the arc, the solver falls back to the tangent points
                // from the end point. It keeps the one closest to the thru point, not to the end
                // point.
                if (intersectionInfos.Count == 0)
                    {
                    var pFPColl = baseElement.ProjectPointOnTangentAll (endPoint);
                    if (pFPColl == null)
                        return null;
                    foreach(LinearPoint pFP in pFPColl)
                        {
                        var pointOn = pFP.Coordinates;
                        var length = BCMath.Distance2d(pointOn.X, pointOn.Y, ThruPoint.Value.X, ThruPoint.Value.Y);

                        if (length < distance)
                            {
                            distance = length;
                            solution = pointOn;
                            }
                        }
                    }
                else
                    {
                    foreach (LinearIntersection intersectInfo in intersectionInfos)
                        {
                        var pointOn = intersectInfo.PointOn1.Coordinates;
                        var length = BCMath.Distance2d(pointOn.X, pointOn.Y, endPoint.X, endPoint.Y);

                        if (length < distance)
                            {
                            distance = length;
                            solution = pointOn;
                            }
                        }
                    }
                }

            // Any mode that found no point ends here with an error, and null is returned.
            if (Helper.IsPointUndefined (solution))
                ConstrainedPoint.SetError ();
            else
                {
                if (solution.X > endPoint.X)
                    result = new ProfileLine (endPoint, solution);
                else
                    result = new ProfileLine (solution, endPoint);

                if (result != null)
                    ConstrainedPoint.SetCoordinates (solution);
                }

            return result;
            }

        /// <summary>
        /// Solves against a back parabola. The steps match the circular arc solver except for the
        /// nonzero delta slope case, which is solved in closed form here instead of by iteration.
        /// </summary>
        private ProfileLine ConstructFromParabola (ProfileParabola baseElement)
            {
            ProfileLine result = null;
            DPoint3d solution = Helper.UndefinedPoint;

            if (Slope != null)
                {
                // Same slope mode as for the arc: the tangency point on the extended parabola,
                // with a signed length that is negative for Back. Length must be present.
                var pFP = (Helpers.ExtendElement(baseElement) as ProfileParabola).GetPointAtSlope(Slope.Value);
                if (pFP == null)
                    return null;

                var distanceFP = m_solutionSelection.Value == SolutionSelection.Back ? -Math.Abs(Length.Value) : Math.Abs(Length.Value);

                var pline_FP = new ProfileLine(pFP.Coordinates, Slope.Value, distanceFP);
                if (pline_FP == null)
                    return null;
                if (pline_FP.Length == 0)
                    return null;
                ConstrainedPoint.SetCoordinates(pFP.Coordinates);
                return pline_FP;
                }

            var endPoint = EndPoint.Value;

            // Zero delta: the tangent points from the end point. The last one on the chosen side
            // is kept, with Ahead meaning a smaller X and Back a larger X.
            if (DeltaSlope != null && DeltaSlope.Value == 0.0)
                {
                var pFPColl = baseElement.ProjectPointOnTangentAll(endPoint);
                if(pFPColl == null)
                    return null;
                foreach (LinearPoint pFP in pFPColl)
                    {
                    if (m_solutionSelection.Value == SolutionSelection.Ahead && pFP.Coordinates.X < endPoint.X ||
                       m_solutionSelection.Value == SolutionSelection.Back && pFP.Coordinates.X > endPoint.X)
                        solution = pFP.Coordinates;
                    }
                }
            else if (DeltaSlope != null)
                {
                // The parabola is taken as y = a(x - summitX)^2 + summitY. Asking that the line
                // from the point at x to the end point have a slope equal to 2a(x - summitX) +
                // delta gives a x^2 + b x + c = 0 with the b and c below.
                double a = baseElement.Coefficient;
                double summitX = baseElement.SummitPoint.Coordinates.X;
                double summitY = baseElement.SummitPoint.Coordinates.Y;
            
                double b = DeltaSlope.Value - 2 * a * EndPoint.Value.X;
                double c = EndPoint.Value.Y - summitY - a * summitX * summitX + (2 * a * summitX - DeltaSlope.Value) * endPoint.X;

                // Example: a 0.001, summit (0,0), end point (100,0) and delta 0.1 give b -0.1 and
                // c -10. The roots are X1 ≈ 161.8 and X2 ≈ -61.8. At 161.8 the parabola's slope is
                // 0.3236 and the line's slope is 0.4236.
                var X1 = (-b + System.Math.Sqrt(b*b - 4*a*c)) / (2*a);
                var X2 = (-b - System.Math.Sqrt(b*b - 4*a*c)) / (2*a);

                var Y1 = a * (X1 - summitX) * (X1 - summitX) + summitY;
                var Y2 = a * (X2 - summitX) * (X2 - summitX) + summitY;

                var length1 = BCMath.Distance2d(X1, Y1, endPoint.X, endPoint.Y);
                var length2 = BCMath.Distance2d(X2, Y2, endPoint.X, endPoint.Y);

                // Ahead takes the root with the smaller X and Back the root with the larger X. In
                // the example above, Back gives 161.8.
                if ((X1 < X2 && m_solutionSelection.Value == SolutionSelection.Ahead) ||
                    (X1 > X2 && m_solutionSelection.Value == SolutionSelection.Back))
                    solution = new DPoint3d(X1, Y1, 0.0);
                else
                    solution = new DPoint3d(X2, Y2, 0.0);
                }
            else if (Length != null)
                {
                double x = endPoint.X + System.Math.Abs (Length.Value);
                if (m_solutionSelection.Value == SolutionSelection.Ahead)
                    x = endPoint.X - System.Math.Abs (Length.Value);

                // As for the arc, an x outside the parabola's range leaves the solution undefined.
                if (baseElement.IsDefinedAtX (x))
                    {
                    solution = new DPoint3d (x, baseElement.GetYAtX (x), 0.0);
                    }
                }
            else
                {
                ProfileLine thruLine = new ProfileLine (endPoint, ThruPoint.Value);
                if (thruLine == null)
                    return null;
                thruLine = thruLine.ExtendOrTrimEnd (1000000.0) as ProfileLine;

                // look for intersection
                double distance = 1E6;
                var intersectionInfos = baseElement.Intersect (thruLine);
                // When the thru line misses, the tangent point closest to the thru point is used.
                // Otherwise the intersection closest to the end point is used.
                if (intersectionInfos.Count == 0)
                    {
                    var pFPColl = baseElement.ProjectPointOnTangentAll(endPoint);
                    if (pFPColl == null)
                        return null;
                    foreach (LinearPoint pFP in pFPColl)
                        {
                        var pointOn = pFP.Coordinates;
                        var length = BCMath.Distance2d(pointOn.X, pointOn.Y, ThruPoint.Value.X, ThruPoint.Value.Y);

                        if (length < distance)
                            {
                            distance = length;
                            solution = pointOn;
                            }
                        }
                    }
                else
                    {
                    foreach (LinearIntersection intersectInfo in intersectionInfos)
                        {
                        var pointOn = intersectInfo.PointOn1.Coordinates;
                        var length = BCMath.Distance2d(pointOn.X, pointOn.Y, endPoint.X, endPoint.Y);

                        if (length < distance)
                            {
                            distance = length;
                            solution = pointOn;
                            }
                        }
                    }
                }

            // The result line runs toward increasing X, and ConstrainedPoint is set only when a
            // point was found.
            if (Helper.IsPointUndefined (solution))
                ConstrainedPoint.SetError ();
            else
                {
                if (solution.X > endPoint.X)
                    result = new ProfileLine (endPoint, solution);
                else
                    result = new ProfileLine (solution, endPoint);

                if (result != null)
                    ConstrainedPoint.SetCoordinates (solution);
                }

            return result;
            }

        /// <summary>
        /// Returns null when there is no back entity, or when the chosen back element is not a
        /// parabola, a circular arc or a line.
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
            {
            if (null == BackProfileEntity)
                return null;

            ProfileElement result = null;

            ProfileElement backElement = BackProfileEntity.BaseProfileGeometry;

            // With a snap point on a complex back profile, the snap point's position rule picks
            // the segment by its SegmentTag. If that segment is itself complex, SegmentIndex picks
            // the sub-element.
            if(BackComponentSnapPoint != null && BackProfileEntity.BaseProfileGeometry is ProfileComplex)
                {
                Pnt2dToLinElemPositionRule backRule = BackComponentSnapPoint.PointElement.GeometricRule as Pnt2dToLinElemPositionRule;
                if(backRule != null)
                    {
                    backElement = BackElement.GetGeometry(backRule.SegmentTag) as ProfileElement;
                    if(backElement is ProfileComplex)
                        {
                        backElement = (backElement as ProfileComplex).GetSubProfileElements()[backRule.SegmentIndex];
                        }
                    }
                }
            else if(BackProfileEntity.BaseProfileGeometry is ProfileComplex)
                {
                // Without a snap point, the first sub-element whose end X is past the end point's
                // X is used. If there is none, the last sub-element is used.
                foreach (ProfileElement element in (backElement as ProfileComplex).GetSubProfileElements())
                    {
                    backElement = element;
                    if(EndPoint.Value.X < element.EndPoint.Coordinates.X)
                        break;
                    }
                }

            // Extending the element first lets the joining point fall beyond its original ends.
            backElement = Helpers.ExtendElement(backElement) as ProfileElement;

            // A nonzero BackOffset makes the solvers work against a parallel offset profile
            // instead of the element itself.
            if (BackOffset.Value != 0)
                backElement = backElement.GetOffsetProfile(BackOffset.Value);

            if (backElement is ProfileParabola)
                {
                result = ConstructFromParabola (backElement as ProfileParabola);
                }
            else if (backElement is ProfileCircularArc)
                {
                result = ConstructFromCircularArc (backElement as ProfileCircularArc);
                }
            else if (backElement is ProfileLine)
                {
                result = ConstructFromLine (backElement);
                }

            return result;
            }

        #endregion Private Properties and Methods

        #region Types

        /// <summary>
        /// Keys for the entry slots. The LengthSlopeThru and EndPointSlope slots each hold one of
        /// several entry types, as described above.
        /// </summary>
        public enum EntryTag
            {
            EndPointSlope = 5,
            LengthSlopeThru = 7,
            BackComponentSnapPoint = 8
            }

        /// <summary>
        /// In the length, zero delta slope and parabola delta slope solves, Back picks the joining
        /// point at the larger X and Ahead the one at the smaller X.
        /// </summary>
        public enum SolutionSelection
            {
            Back = 1,
            Ahead = 2
            }

        #endregion Types
        }
    }
