/*
 * Builds one vertical curve, either a parabola or a circular arc, that leaves a back profile
 * element tangentially at a given station, and reads its grade, length and curvature back out.
 * Inputs are kept as shallow-copied entries keyed by EntryTag. One slot is shared by the VC
 * parameter and the radius, and another by the length and the end grade. The constructors fill
 * these slots and then call CreateGeometry, and ConstructTarget dispatches by the curve-geometry
 * option to ConstructCircularArc or to the parabola path. Both paths take the back element from
 * BackProfileElement, extend and offset it, drop the start point onto it vertically, build
 * candidate curves, keep one passing within 0.1 of that start, and record in m_isReversed and the
 * constrained point which end touches the back. Several modes overwrite SolutionSelect, so the
 * sag/crest option is partly an output.
 */
using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.LinearGeometry;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// ProfileCurveFromElementRule
    /// </summary>
    public class ProfileCurveFromElementRule : ProfileByElementRule
    {
        #region constructor
        /// <summary>
        /// Parameterless constructor with no entries added and no geometry built; reached through
        /// Create.
        /// </summary>
        protected ProfileCurveFromElementRule() : base()
        { }
        /// <summary>
        /// Internal factory returning an empty rule, with no entries and no geometry, for code that
        /// fills the entries afterwards.
        /// </summary>
        internal static ProfileCurveFromElementRule Create()
        {
            return new ProfileCurveFromElementRule();
        }

        #endregion

        /// <summary>
        /// Keys of the entry slots. VCParameterOrRadius and LengthEndGrade each hold one of two
        /// entry types, and the typed properties below tell them apart with an as-cast.
        /// </summary>
        public enum EntryTag
        {
            Startpoint = 4,
            VCParameterOrRadius = 5,
            LengthEndGrade = 6,
            Endpoint = 7,
            BackComponentSnapPoint = 8
        }

        /// <summary>
        /// Sign choice for the curve. In ConstructCircularArc, Sag picks the candidate with
        /// negative radius; in the parabola path, Sag passes a positive VC parameter to the
        /// tangent-parabola constructor and Crest passes a negative one.
        /// </summary>
        public enum SolutionSelection
        {
            Sag = 1,
            Crest = 2
        }

        

        /// <summary>
        /// Builds the rule from a VC parameter or a radius plus start, end and snap points, storing
        /// shallow copies of each non-null input, then builds the geometry right away.
        /// </summary>
        public ProfileCurveFromElementRule(Bentley.RalmeNo.Model.CivilModel civilModel, ProfileEntity referenceProfile, VerticalCurveParameterEntry vcParameter,  RadiusEntry radius, PointEntry startPoint, PointEntry endPoint, Bentley.RalmeNo.GeometryModel.DeltaZEntry vOffset, Bentley.RalmeNo.Objects.OptionEntry<SolutionSelection> transitionSolution, PointEntry backSnapPoint, Bentley.RalmeNo.Objects.OptionEntry<ProfileCurveGeometry> curveGeometry, Bentley.RalmeNo.Objects.OptionEntry<ElementExtendOrTrimElementOption> truncateOption, BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, referenceProfile, vOffset, new Bentley.RalmeNo.GeometryModel.TransitionDefinition(), curveGeometry, truncateOption, constrainedPointEntity2dFactory)
        {
            // vcParameter and radius are filed under the same tag, so VCParameter and Radius both
            // read that slot and each yields null unless the stored entry has its own type.
            if (vcParameter != null)
                AddEntry((uint)EntryTag.VCParameterOrRadius, vcParameter.ShallowCopy());
            if (radius != null)
                AddEntry((uint)EntryTag.VCParameterOrRadius, radius.ShallowCopy());
            if (startPoint != null)
                AddEntry((uint)EntryTag.Startpoint, startPoint.ShallowCopy());
            if (endPoint != null)
                AddEntry((uint)EntryTag.Endpoint, endPoint.ShallowCopy());
            if (backSnapPoint != null)
                AddEntry((uint)EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy());
            // The option object passed in is stored by reference, not copied, so later writes to
            // SolutionSelect during construction show through the caller's instance.
            m_solutionSelection = transitionSolution;
            // Geometry is created last, after every entry is in place, because construction reads
            // StartPoint, EndPoint and the other slots.
            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Same as the first constructor without the VC parameter and radius slots. ConstructTarget
        /// then falls through to the through-end-point mode, so EndPoint is expected to be set.
        /// </summary>
        public ProfileCurveFromElementRule(Bentley.RalmeNo.Model.CivilModel civilModel, ProfileEntity referenceProfile, PointEntry startPoint, PointEntry endPoint, Bentley.RalmeNo.GeometryModel.DeltaZEntry vOffset, Bentley.RalmeNo.Objects.OptionEntry<SolutionSelection> transitionSolution, PointEntry backSnapPoint, Bentley.RalmeNo.Objects.OptionEntry<ProfileCurveGeometry> curveGeometry, Bentley.RalmeNo.Objects.OptionEntry<ElementExtendOrTrimElementOption> truncateOption, BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, referenceProfile, vOffset, new Bentley.RalmeNo.GeometryModel.TransitionDefinition(), curveGeometry, truncateOption, constrainedPointEntity2dFactory)
        {
            if (startPoint != null)
                AddEntry((uint)EntryTag.Startpoint, startPoint.ShallowCopy());
            if (endPoint != null)
                AddEntry((uint)EntryTag.Endpoint, endPoint.ShallowCopy());
            if (backSnapPoint != null)
                AddEntry((uint)EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy());
            m_solutionSelection = transitionSolution;
            CreateGeometry(factory, false);
        }
        #region utility functions
        /// <summary>
        /// Returns null when the Endpoint slot is empty or holds another entry type.
        /// </summary>
        public virtual Bentley.RalmeNo.GeometryModel.PointEntry EndPoint
        {
            get { return GetEntry((uint)EntryTag.Endpoint) as PointEntry; }
        }
        public virtual Bentley.RalmeNo.GeometryModel.PointEntry StartPoint
        {
            get { return GetEntry((uint)EntryTag.Startpoint) as PointEntry; }
        }

        /// <summary>
        /// Defaults to Sag. The through-point and end-grade modes of construction overwrite it from
        /// the fitted curve.
        /// </summary>
        Bentley.RalmeNo.Objects.OptionEntry<SolutionSelection> m_solutionSelection = new Bentley.RalmeNo.Objects.OptionEntry<SolutionSelection>(SolutionSelection.Sag);
        public Bentley.RalmeNo.Objects.OptionEntry<SolutionSelection> SolutionSelect
        {
            get { return m_solutionSelection; }
            set { m_solutionSelection = value; }
        }

        public virtual Bentley.RalmeNo.GeometryModel.DistanceEntry Length
        {
            get { return GetEntry((uint)EntryTag.LengthEndGrade) as DistanceEntry; }
        }
        /// <summary>
        /// Written by construction: true when the built curve meets the back element at its end
        /// rather than its start. It is also read back to lay Length off in the negative X
        /// direction from the start.
        /// </summary>
        public Bentley.RalmeNo.Objects.BoolEntry isReverse
        {
            get { return m_isReversed; }
            set { m_isReversed = value; }
        }
        Bentley.RalmeNo.Objects.BoolEntry m_isReversed = new Bentley.RalmeNo.Objects.BoolEntry(false);
        /// <summary>
        /// Reads the shared slot; returns null when that slot holds a RadiusEntry.
        /// </summary>
        public virtual Bentley.RalmeNo.GeometryModel.VerticalCurveParameterEntry VCParameter
        {
            get { return GetEntry((uint)EntryTag.VCParameterOrRadius) as VerticalCurveParameterEntry; }
        }
        /// <summary>
        /// Reads the shared slot; returns null when that slot holds a VerticalCurveParameterEntry.
        /// </summary>
        public RadiusEntry Radius
        {
            get { return GetEntry((uint)EntryTag.VCParameterOrRadius) as RadiusEntry; }
        }
        /// <summary>
        /// Reads the slot shared with Length; returns null when that slot holds a distance.
        /// </summary>
        public virtual Bentley.RalmeNo.GeometryModel.SlopeEntry EndGrade
        {
            get { return GetEntry((uint)EntryTag.LengthEndGrade) as SlopeEntry; }
        }
        public Bentley.RalmeNo.GeometryModel.PointEntry BackComponentSnapPoint
        {
            get { return GetEntry((uint)EntryTag.BackComponentSnapPoint) as PointEntry; }
        }
        /// <summary>
        /// Keeps the snap slot in step with the argument: adds when the slot is empty, removes when
        /// null is passed, and replaces only when a different object is passed. Passing the stored
        /// object does nothing.
        /// </summary>
        public void SetBackComponentSnapPoint(Bentley.RalmeNo.GeometryModel.PointEntry point)
        {
            var entry = GetEntry((uint)EntryTag.BackComponentSnapPoint);
            if ((null == entry) && (null != point))
                AddEntry((uint)EntryTag.BackComponentSnapPoint, point.ShallowCopy());
            else if ((null != entry) && (null == point))
                RemoveEntry((uint)EntryTag.BackComponentSnapPoint, entry);
            else if ((null != entry) && (null != point) && (BackComponentSnapPoint != point))
                ReplaceEntry((uint)EntryTag.BackComponentSnapPoint, BackComponentSnapPoint, point.ShallowCopy());
        }
        /// <summary>
        /// Returns the grade at the end of the built curve that leaves the back element. It
        /// projects both curve ends perpendicular onto the back geometry; the end with the larger
        /// absolute offset is the free end. For example, if the start offset is 0 and the end
        /// offset is 3, it returns EndSlope, otherwise StartSlope. It returns 0 when there is no
        /// curve or the curve is neither a parabola nor an arc.
        /// </summary>
        public double GetEndGrade()
        {
            LinearGeometry.ProfileElement referenceProfile = this.GetCurveGeometry();
            double value = 0;
            if (null != referenceProfile)
            {
                // The back geometry is cast directly to LinearElement here, unlike the as-casts
                // used elsewhere.
                var m_backReferenceProfile = (Bentley.RalmeNo.LinearGeometry.LinearElement)this.BackProfileEntity.BaseProfileGeometry;
                var startOffset = m_backReferenceProfile.ProjectPointOnPerpendicular(referenceProfile.StartPoint.Coordinates);

                if (Math.Abs(m_backReferenceProfile.ProjectPointOnPerpendicular(referenceProfile.EndPoint.Coordinates).Offset) > Math.Abs(startOffset.Offset))
                {
                    if (referenceProfile is Bentley.RalmeNo.LinearGeometry.ProfileParabola)
                        value = (referenceProfile as Bentley.RalmeNo.LinearGeometry.ProfileParabola).EndSlope;
                    else if (referenceProfile is Bentley.RalmeNo.LinearGeometry.ProfileCircularArc)
                        value = (referenceProfile as Bentley.RalmeNo.LinearGeometry.ProfileCircularArc).EndSlope;
                    else
                        value = 0;
                }
                else
                {
                    if (referenceProfile is Bentley.RalmeNo.LinearGeometry.ProfileParabola)
                        value = (referenceProfile as Bentley.RalmeNo.LinearGeometry.ProfileParabola).StartSlope;
                    else if (referenceProfile is Bentley.RalmeNo.LinearGeometry.ProfileCircularArc)
                        value = (referenceProfile as Bentley.RalmeNo.LinearGeometry.ProfileCircularArc).StartSlope;
                    else
                        value = 0;
                }
            }
            return value;
        }
        /// <summary>
        /// Horizontal (projected) length of the built curve, or 0 when GetCurveGeometry finds none.
        /// </summary>
        public double GetLength()
        {
            LinearGeometry.ProfileElement referenceProfile = this.GetCurveGeometry();
            double value = 0;
            if (null != referenceProfile)
                value = referenceProfile.ProjectedLength;
            return value;
        }

        /// <summary>
        /// Curvature parameter of the built curve: the radius for an arc, or the K-style value
        /// 1/(2c) for a parabola y = c·x². For example, c = 0.00025 gives 2000, the horizontal
        /// distance per unit change of grade.
        /// </summary>
        public double GetVCP()
        {
            LinearGeometry.ProfileElement referenceProfile = this.GetCurveGeometry();
            double value = 0;
            if (null != referenceProfile)
            {
                if (referenceProfile is Bentley.RalmeNo.LinearGeometry.ProfileParabola)
                {
                    var temp = referenceProfile as Bentley.RalmeNo.LinearGeometry.ProfileParabola;
                    // For a parabola with coefficient c, the slope changes by 2c per unit of X, so
                    // 1/(2c) is the length needed for a unit change in grade.
                    value = 1 / (2 * temp.Coefficient);
                }
                else if (referenceProfile is Bentley.RalmeNo.LinearGeometry.ProfileCircularArc)
                {
                    value = (referenceProfile as Bentley.RalmeNo.LinearGeometry.ProfileCircularArc).Radius;
                }
                else
                    value = 0;
            }
            return value;
        }

        /// <summary>
        /// Radius of the built curve when it is a circular arc, otherwise 0. A parabola yields 0
        /// here even though GetVCP gives a value.
        /// </summary>
        public double GetRadius()
        {
            LinearGeometry.ProfileCircularArc referenceProfile = this.GetCurveGeometry() as Bentley.RalmeNo.LinearGeometry.ProfileCircularArc;
            double value = 0;
            if (null != referenceProfile)
            {
                value = referenceProfile.Radius;
            }
            return value;
        }
     
        /// <summary>
        /// Returns the target entity's geometry only when the entity is in the Valid state and the
        /// geometry is a single profile element rather than a LinearComplex; every reader above
        /// relies on this null for "no curve".
        /// </summary>
        public LinearGeometry.ProfileElement GetCurveGeometry()
        {
            if (this.TargetProfileEntity.State == State.Valid)
            {
                var tempElement = this.TargetProfileEntity.BaseGeometry;
                if ((!((tempElement is Bentley.RalmeNo.LinearGeometry.LinearComplex))) && ((tempElement is Bentley.RalmeNo.LinearGeometry.ProfileElement)))
                {
                    return (tempElement as Bentley.RalmeNo.LinearGeometry.ProfileElement);
                }
            }
            return null;
        }
        /// <summary>
        /// Adds the end point when its slot is empty, otherwise replaces it only if a different
        /// object is passed. The stored value is always a shallow copy, never the argument itself.
        /// </summary>
        public void SetEndPoint(PointEntry pnt)
        {
            if (GetEntry((uint)EntryTag.Endpoint) == null)
            {
                AddEntry((uint)EntryTag.Endpoint, pnt.ShallowCopy());
                return;
            }

            if (EndPoint != pnt)
                ReplaceEntry((uint)EntryTag.Endpoint, EndPoint, pnt.ShallowCopy());
        }
        /// <summary>
        /// Same add-or-replace logic as SetEndPoint, applied to the start slot that construction
        /// projects onto the back element.
        /// </summary>
        public void SetStartPoint(PointEntry pnt)
        {
            if (GetEntry((uint)EntryTag.Startpoint) == null)
            {
                AddEntry((uint)EntryTag.Startpoint, pnt.ShallowCopy());
                return;
            }

            if (StartPoint != pnt)
                ReplaceEntry((uint)EntryTag.Startpoint, StartPoint, pnt.ShallowCopy());
        }
        /// <summary>
        /// Length and end grade share one slot, so setting a length displaces any end grade stored
        /// there. A null length removes an existing length, and passing the stored object leaves
        /// the slot unchanged.
        /// </summary>
        public void SetLength(DistanceEntry length)
        {
            var temp = GetEntry((uint)EntryTag.LengthEndGrade);
            if (temp == null)
                AddEntry((uint)EntryTag.LengthEndGrade, length.ShallowCopy());
            else if (temp is PointEntry)
            {
                ReplaceEntry((uint)EntryTag.LengthEndGrade, EndPoint, length.ShallowCopy());
            }
            else if (temp is SlopeEntry)
            {
                ReplaceEntry((uint)EntryTag.LengthEndGrade, EndGrade, length.ShallowCopy());
            }
            else if (length == null)
                RemoveEntry((uint)EntryTag.LengthEndGrade, Length);
            else if (Length != length)
                ReplaceEntry((uint)EntryTag.LengthEndGrade, Length, length.ShallowCopy());
        }
        /// <summary>
        /// Mirror of SetLength: stores an end grade in the shared slot and displaces any length
        /// held there. A null grade removes an existing grade.
        /// </summary>
        public void SetEndGrade(SlopeEntry endGrade)
        {
            var temp = GetEntry((uint)EntryTag.LengthEndGrade);
            if (temp == null)
                AddEntry((uint)EntryTag.LengthEndGrade, endGrade.ShallowCopy());
            else if (temp is PointEntry)
            {
                ReplaceEntry((uint)EntryTag.LengthEndGrade, EndPoint, endGrade.ShallowCopy());
            }
            else if (temp is DistanceEntry)
            {
                ReplaceEntry((uint)EntryTag.LengthEndGrade, Length, endGrade.ShallowCopy());
            }
            else if (endGrade == null)
                RemoveEntry((uint)EntryTag.LengthEndGrade, EndGrade);
            else if (EndGrade != endGrade)
                ReplaceEntry((uint)EntryTag.LengthEndGrade, EndGrade, endGrade.ShallowCopy());
        }
        /// <summary>
        /// Writes the VC parameter into the slot shared with the radius. When the slot holds a
        /// radius, VCParameter reads null, so the reference check passes and ReplaceEntry is called
        /// with a null old entry.
        /// </summary>
        public void SetVCParameter(VerticalCurveParameterEntry vcParamater)
        {
            if (GetEntry((uint)EntryTag.VCParameterOrRadius) == null)
            {
                AddEntry((uint)EntryTag.VCParameterOrRadius, vcParamater.ShallowCopy());
                return;
            }

            if (VCParameter != vcParamater)
                ReplaceEntry((uint)EntryTag.VCParameterOrRadius, VCParameter, vcParamater.ShallowCopy());
        }
        /// <summary>
        /// Removes the shared slot only when it holds a VC parameter; if it holds a radius,
        /// VCParameter is null and that null is what gets passed as the entry to remove.
        /// </summary>
        public void RemoveVCParameter()
        {
            if (GetEntry((uint)EntryTag.VCParameterOrRadius) != null)
                RemoveEntry((uint)EntryTag.VCParameterOrRadius, VCParameter);
        }
        /// <summary>
        /// Adds the radius or replaces whatever the shared slot holds, VC parameter included,
        /// because it compares against the raw entry rather than the typed Radius property.
        /// </summary>
        public void SetRadius(RadiusEntry radius)
        {
            var entry = GetEntry((uint)EntryTag.VCParameterOrRadius);
            if (entry == null)
            {
                AddEntry((uint)EntryTag.VCParameterOrRadius, radius.ShallowCopy());
                return;
            }

            if (entry != radius)
                ReplaceEntry((uint)EntryTag.VCParameterOrRadius, entry, radius.ShallowCopy());
        }
        #endregion
        #region create profile

        /// <summary>
        /// Builds a tangent circular arc in one of three modes: end grade with radius (taken from
        /// the VC parameter slot), a Radius with Length or EndPoint, or an arc through EndPoint.
        /// The result is then tested against the start station and oriented. It returns null when
        /// no arc fits, and a one-element ProfileComplex when ReverseStatus is true.
        /// </summary>
        public ProfileElement ConstructCircularArc()
        {
            // The back element is extended first so that tangency and projection still work when
            // the start station lies just beyond its original ends.
            ProfileElement result = this.BackProfileElement;
            result = Helpers.ExtendElement(result) as ProfileElement;

            ProfileCircularArc[] refArcArray = null;
            ProfileCircularArc[] returnArray = null;
            ProfileCircularArc referenceArc = null;

            //the back line is offset now
            if (BackOffset.Value != 0)
                result = result.GetOffsetProfile(BackOffset.Value);

            // Only the start X is kept; Y is replaced by the back element's height at that X, so
            // the curve always starts on the (offset) back element.
            var startPoint = this.StartPoint.Value;
            startPoint.Y = result.GetYAtX(startPoint.X);
            double originalStaX = startPoint.X;
            double originalStaY = startPoint.Y;
            // End-grade mode. The VC parameter value is used as the arc radius, and the arc turns
            // from the back grade at the start to EndGrade.
            if (null != this.EndGrade && null != this.VCParameter)
            {
                double ce = result.GetSlopeAtX(startPoint.X);
                double vcGrade = this.EndGrade.Value;
                double ceAngle = Math.Atan(ce);
                double vcGradeAngle = Math.Atan(vcGrade);
                // R·(sin a2 − sin a1) is the horizontal extent of an arc of radius R turning
                // between tangent angles a1 and a2. For example, R = 2000 with grades 0.02 and
                // −0.03 gives about 100; under 0.001 no arc is built.
                if (Math.Abs(VCParameter.Value * (Math.Sin(ceAngle) - Math.Sin(vcGradeAngle))) < 0.001)
                {
                    return null;
                }
                // A long tangent line from the start point gives the perpendicular direction along
                // which the arc's center is found.
                LinearGeometry.ProfileLine templine = new LinearGeometry.ProfileLine(startPoint, ce, 1000);
                double radius = VCParameter.Value;
                double tempRadius = radius;
                // The center lies 90° to the tangent; for a falling back grade both the offset
                // sign and the 90° turn flip.
                double centerPointAngle = ceAngle + 90.0 / 180 * Math.PI;
                if (ce < 0)
                {
                    tempRadius = -radius;
                    centerPointAngle = ceAngle - 90.0 / 180 * Math.PI;
                }


                // Builds the arc from the point offset by the signed radius from the tangent line,
                // the radius, the angle toward the center, and the turn between the two grades;
                // the arc is assigned directly, bypassing the candidate filter below.
                referenceArc = new LinearGeometry.ProfileCircularArc(templine.GetPointAtDistanceOffset(0, tempRadius).Coordinates, VCParameter.Value, centerPointAngle, (vcGradeAngle - ceAngle));

            }
            else if (null != this.Radius)
            {
                // The far end is the start shifted by Length (leftward when m_isReversed is set),
                // or the stored EndPoint when no length is given.
                var endPoint = startPoint;
                if (null != this.Length)
                    endPoint.X += m_isReversed.Value ? -this.Length.Value : this.Length.Value;
                else
                    endPoint = this.EndPoint.Value;
                // An end point at X exactly 0 sends every candidate to the start-height filter
                // below instead of choosing by radius sign.
                if (endPoint.X == 0)
                {
                    var m_endPoint = new DPoint3d(startPoint.X + 60, startPoint.Y);
                    refArcArray = ProfileCircularArcConstructor.CreateTangentCircularArc(result, startPoint, endPoint, this.Radius.Value);
                }
                else
                {
                    double circularRadius = this.Radius.Value;
                    returnArray = ProfileCircularArcConstructor.CreateTangentCircularArc(result, startPoint, endPoint, circularRadius);
                    // The candidate list is searched for an exact radius match: Sag looks for
                    // −Radius and Crest for +Radius, so a radius of 500 with Sag keeps only a
                    // candidate whose radius is −500. When several match, the last one wins.
                    if (m_solutionSelection.Value == SolutionSelection.Sag)
                        circularRadius = -circularRadius;
                    for (int i = 0; i < returnArray.Length; i++)
                    {
                        if (returnArray[i].Radius == circularRadius)
                            referenceArc = returnArray[i];
                    }
                }
            }
            else if (EndPoint.Value.DistanceXY(startPoint) > 1)
            {
                // The foot of the start on the back element supplies the tangent direction at
                // which the arc must leave.
                var backPerpendicular = result.ProjectPointOnPerpendicular(startPoint);

                // When the end point lies ahead in X the arc follows the back tangent; otherwise
                // the tangent vector is reversed so the arc runs back toward lower X.
                bool isReverse = backPerpendicular.Coordinates.X < EndPoint.Value.X;

                ProfileCircularArc tempArc = null;

                if (isReverse)
                {
                    tempArc = ProfileCircularArc.Create2(startPoint, EndPoint.Value, backPerpendicular.TangentDirection);
                }
                else
                {
                    tempArc = ProfileCircularArc.Create2(startPoint, EndPoint.Value, Math.Atan2(-backPerpendicular.TangentVector.Y, -backPerpendicular.TangentVector.X));
                }

                if (null != tempArc)
                {
                    // The sag/crest option is derived from the fitted arc: a positive radius means
                    // Crest, otherwise Sag.
                    m_solutionSelection.Value = SolutionSelection.Sag;
                    if (tempArc.Radius > 0)
                        m_solutionSelection.Value = SolutionSelection.Crest;
                    refArcArray = new ProfileCircularArc[1];
                    refArcArray[0] = tempArc;
                }

            }
            // A candidate is accepted only if it passes within 0.1 vertically of the projected
            // start; with two candidates the first match wins.
            if (null != refArcArray)
            {
                if (refArcArray.Length == 1)
                {
                    if (Math.Abs(refArcArray[0].GetYAtX(originalStaX) - originalStaY) < 0.1)
                    {
                        referenceArc = refArcArray[0];
                    }
                }
                else if (refArcArray.Length == 2)
                {
                    if (Math.Abs(refArcArray[0].GetYAtX(originalStaX) - originalStaY) < 0.1)
                    {
                        referenceArc = refArcArray[0];
                    }
                    else if (Math.Abs(refArcArray[1].GetYAtX(originalStaX) - originalStaY) < 0.1)
                    {
                        referenceArc = refArcArray[1];
                    }
                }
            }
            // Orientation: the end of the arc farther from the back element is the free end, so
            // the other end touches the back. The constrained point is placed at that touching
            // end, and m_isReversed records whether it is the arc's end.
            if (null != referenceArc)
            {
                var perpendicular = result.ProjectPointOnPerpendicular(referenceArc.StartPoint.Coordinates);
                if (Math.Abs(result.ProjectPointOnPerpendicular(referenceArc.EndPoint.Coordinates).Offset) > Math.Abs(perpendicular.Offset))
                {
                    m_isReversed.Value = false;
                    this.ConstrainedPoint.SetCoordinates(referenceArc.StartPoint.Coordinates);
                }
                else
                {
                    m_isReversed.Value = true;
                    this.ConstrainedPoint.SetCoordinates(referenceArc.EndPoint.Coordinates);
                }
            }
            else
                this.ConstrainedPoint.SetError();
            if (null != referenceArc)
                Math.Abs(referenceArc.Radius);
            // With ReverseStatus set, the arc is wrapped in a ProfileComplex instead of being
            // returned bare.
            if ((null != referenceArc) && ((ReverseStatus)))
            {
                return new ProfileComplex(new ProfileElement[] {referenceArc });

            }
            else
            {
                if (null != referenceArc)
                {
                    return referenceArc;
                }
            }
            return referenceArc;
        }

        /// <summary>
        /// Chooses the back element the curve attaches to. A complex holding a single line string
        /// is replaced by a straight tangent line, 1000 long in the negative direction, through the
        /// start X. If a back snap point exists and the back geometry is complex, the segment named
        /// by the snap point's position rule is used instead.
        /// </summary>
        internal LinearGeometry.ProfileElement BackProfileElement
        {
            get
            {
                var m_backReferenceProfile = this.BackProfileEntity.BaseProfileGeometry;
                if (m_backReferenceProfile is ProfileComplex)
                {
                    var m_backProfileArray = (m_backReferenceProfile as ProfileComplex).GetSubProfileElements();
                    if (m_backProfileArray.Length == 1)
                    {
                        if (m_backProfileArray[0] is ProfileLineString)//Poly Line is composed by mutiple linestring
                        {
                            m_backReferenceProfile = m_backProfileArray[0] as LinearGeometry.ProfileLineString;
                            double coordinateX = this.StartPoint.Value.X;
                            double coordinateY = m_backReferenceProfile.GetYAtX(coordinateX);
                            double slopeAtX = m_backReferenceProfile.GetSlopeAtX(coordinateX);
                            m_backReferenceProfile = new LinearGeometry.ProfileLine(new DPoint3d(coordinateX, coordinateY), slopeAtX, -1000);
                        }
                    }
                }

                if (this.BackComponentSnapPoint != null && this.BackProfileEntity.BaseProfileGeometry is ProfileComplex)
                {
                    // The snap point locates its back segment only when its geometric rule is a
                    // Pnt2dToLinElemPositionRule; other rules leave the earlier choice in place.
                    var rule = this.BackComponentSnapPoint.PointElement.GeometricRule as Bentley.RalmeNo.GeometryModel.Pnt2dToLinElemPositionRule;
                    if (null != rule)
                    {
                        m_backReferenceProfile = this.BackElement.GetGeometry(rule.SegmentTag) as LinearGeometry.ProfileElement;
                        if (m_backReferenceProfile is Bentley.RalmeNo.LinearGeometry.ProfileComplex)
                        {
                            // When the tagged segment is itself a complex, SegmentIndex picks the
                            // single sub-element from it.
                            m_backReferenceProfile = ((m_backReferenceProfile as Bentley.RalmeNo.LinearGeometry.ProfileComplex).GetSubProfileElements()[rule.SegmentIndex]);
                        }
                    }
                }
                return m_backReferenceProfile;
            }
        }

        /// <summary>
        /// Entry point for building the target curve. Arc geometry goes to ConstructCircularArc;
        /// everything else builds a tangent parabola by end grade, by VC parameter with Length or
        /// EndPoint, or through EndPoint.
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
            {
                return ConstructCircularArc();
            }

            ProfileElement result = this.BackProfileElement;
            result = Helpers.ExtendElement(result) as ProfileElement;

            ProfileParabola[] refParaArray = null;
            ProfileParabola[] returnArray = null;
            ProfileParabola referencePara = null;

            //the back line is offset now
            if (BackOffset.Value != 0)
                result = result.GetOffsetProfile(BackOffset.Value);
            var startPoint = this.StartPoint.Value;//perpendicular foot is to be start point,dissmiss offset

            // As in the arc path, the start keeps its X but takes the height of the offset back
            // element there.
            startPoint.Y = result.GetYAtX(startPoint.X);
            double originalStaX = startPoint.X;
            double originalStaY = startPoint.Y;
            #region CrestCurve
            // End-grade mode. The length follows from the K value as L = |K·(g2 − g1)|; the sign
            // and side of the curve are then chosen and the candidate is shifted into place.
            if (null != this.EndGrade && null != this.VCParameter)
            {
                // Slope at the back element's own end, used as the entering grade unless a back
                // parabola gives a better point below.
                double endPtSlopeAtX = result.GetSlopeAtX(result.EndPoint.Coordinates.X);
                bool tempSign = false;
                // When the back element is a parabola, its grade varies, so the entering grade is
                // taken at the end of the previously built target that lies nearer the back
                // element. tempSign marks that this end is the target's end point.
                if (result is ProfileParabola)
                {//for the case fillet start line can not project to back line
                    DPoint3d endPoint = DPoint3d.Zero;
                    LinearPoint ptPerpendicular = result.ProjectPointOnPerpendicular(TargetLinearEntity.BaseGeometry.StartPoint.Coordinates);
                    // Compares perpendicular offsets of the previous target's two ends; the end
                    // with the smaller offset is the one on the back element.
                    if (Math.Abs(result.ProjectPointOnPerpendicular(TargetLinearEntity.BaseGeometry.EndPoint.Coordinates).OffsetOnExtension) > Math.Abs(ptPerpendicular.OffsetOnExtension))
                        endPoint = TargetLinearEntity.BaseGeometry.StartPoint.Coordinates;
                    else
                    {
                        tempSign = true;
                        endPoint = TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;
                    }
                    // The back parabola is extended or trimmed by vertical projection so that it
                    // reaches the contact X before its slope is sampled there.
                    if (endPoint.X > result.EndPoint.Coordinates.X)
                    {
                        if (result is ProfileParabola)
                        {
                            result = (result as ProfileParabola).ExtendOrTrimEndByPointByVerticalProjection(endPoint) as ProfileParabola;
                        }

                    }
                    else if (endPoint.X < result.StartPoint.Coordinates.X)
                    {
                        if (result is ProfileParabola)
                        {
                            result = (result as ProfileParabola).ExtendOrTrimBeginByPointByVerticalProjection(endPoint) as ProfileParabola;
                        }
                    }
                    endPtSlopeAtX = result.GetSlopeAtX(endPoint.X);
                }

                double vcGrade = this.EndGrade.Value;
                // For example, K = 2000, an end grade of −0.03 and an entering grade of 0.02 give
                // a length of 2000 × 0.05 = 100.
                double vcLength = Math.Abs(this.VCParameter.Value * (vcGrade - endPtSlopeAtX));
                if (Math.Abs(vcLength) < 0.001)
                {
                    return null;
                }

                // A rising grade (end grade above entering grade) means Sag; otherwise Crest. This
                // overwrites any option set by the caller.
                this.m_solutionSelection.Value = SolutionSelection.Crest;
                if (vcGrade > endPtSlopeAtX)
                    this.m_solutionSelection.Value = SolutionSelection.Sag;
                if (m_solutionSelection.Value == SolutionSelection.Sag)
                {
                    // Sag passes +K and Crest −K; if that sign yields no candidate, the opposite
                    // sign is tried next.
                    refParaArray = ProfileParabolaConstructor.CreateTangentParabola(result, startPoint, this.VCParameter.Value, vcLength);
                }
                else//Crest
                {
                    refParaArray = ProfileParabolaConstructor.CreateTangentParabola(result, startPoint, -1 * this.VCParameter.Value, vcLength);
                }

                if (refParaArray.Length == 0)
                {
                    if (m_solutionSelection.Value == SolutionSelection.Sag)
                    {
                        refParaArray = ProfileParabolaConstructor.CreateTangentParabola(result, startPoint, -1 * this.VCParameter.Value, vcLength);
                    }
                    else//Crest
                    {
                        refParaArray = ProfileParabolaConstructor.CreateTangentParabola(result, startPoint, this.VCParameter.Value, vcLength);
                    }
                }


                // When neither sign yields a tangent parabola, no curve can be built.
                if (refParaArray.Length == 0)
                {
                    this.ConstrainedPoint.SetError();
                    return null;
                }
                // The contact end of the first candidate: its end point, or its start point when
                // tempSign is set.
                var resultEndPt = refParaArray[0].EndPoint.Coordinates;
                if (tempSign)
                    resultEndPt = refParaArray[0].StartPoint.Coordinates;

                // The back parabola is stretched to the candidate's contact X so the on-curve test
                // below compares heights at a defined X.
                if (resultEndPt.X > result.EndPoint.Coordinates.X)
                {
                    if (result is ProfileParabola)
                    {
                        result = (result as ProfileParabola).ExtendOrTrimEndByPointByVerticalProjection(resultEndPt) as ProfileParabola;
                    }

                }
                else if (resultEndPt.X < result.StartPoint.Coordinates.X)
                {
                    if (result is ProfileParabola)
                    {
                        result = (result as ProfileParabola).ExtendOrTrimBeginByPointByVerticalProjection(resultEndPt) as ProfileParabola;
                    }
                }

                var tempYatX = result.GetYAtX(resultEndPt.X);
                // If the contact end lies on the back element within 0.0001, the candidate is
                // shifted by vcLength along itself: one end is extended by vcLength and the other
                // given −vcLength, with the two ends swapped when tempSign is set.
                if (Math.Abs(resultEndPt.Y - tempYatX) < 0.0001)
                {
                    if (!tempSign)
                    {
                        refParaArray[0] = refParaArray[0].ExtendOrTrimEndByParameter(vcLength) as ProfileParabola;
                        refParaArray[0] = refParaArray[0].ExtendOrTrimBeginByParameter(-vcLength) as ProfileParabola;
                    }
                    else
                    {
                        refParaArray[0] = refParaArray[0].ExtendOrTrimBeginByParameter(vcLength) as ProfileParabola;
                        refParaArray[0] = refParaArray[0].ExtendOrTrimEndByParameter(-vcLength) as ProfileParabola;
                    }
                }

                resultEndPt = refParaArray[0].EndPoint.Coordinates;
                if (tempSign)
                    resultEndPt = refParaArray[0].StartPoint.Coordinates;

                // A curve whose contact end ends up within 0.1 in X of the start station is
                // rejected.
                if (Math.Abs(resultEndPt.X - originalStaX) < 0.1)
                {
                    return null;
                }
            }
            #endregion
            #region VCSY+Length
            else if (null != this.VCParameter)
            {
                // VC-parameter mode: the far end is the start shifted by Length (negative when
                // reversed) or the stored EndPoint.
                var endPoint = startPoint;
                if (null != this.Length)
                    endPoint.X += m_isReversed.Value ? -this.Length.Value : this.Length.Value;
                else
                    endPoint = this.EndPoint.Value;

                // The stored option chooses the sign of K here. The first candidate defined at the
                // start X is taken directly, and the height filter below is skipped because
                // refParaArray stays null.
                if (m_solutionSelection.Value == SolutionSelection.Sag)
                {
                    returnArray = ProfileParabolaConstructor.CreateTangentParabola(result, startPoint, endPoint, this.VCParameter.Value);
                    if (returnArray.Length != 0 && returnArray[0].IsDefinedAtX(originalStaX))
                    {
                        referencePara = returnArray[0];
                    }
                    else if (returnArray.Length > 1 && returnArray[1].IsDefinedAtX(originalStaX))
                    {
                        referencePara = returnArray[1];
                    }
                }
                else  //Crest Curve
                {
                    returnArray = ProfileParabolaConstructor.CreateTangentParabola(result, startPoint, endPoint, -1 * this.VCParameter.Value);

                    if (returnArray.Length != 0 && returnArray[0].IsDefinedAtX(originalStaX))
                    {
                        referencePara = returnArray[0];
                    }
                    else if (returnArray.Length > 1 && returnArray[1].IsDefinedAtX(originalStaX))
                    {
                        referencePara = returnArray[1];
                    }
                }
            }
            #endregion
            #region Original
            else if (BCMath.Distance2d(originalStaX, originalStaY, this.EndPoint.Value.X, this.EndPoint.Value.Y) > 1)
            {
                // Through-point mode, used when neither a VC parameter nor an end grade is set and
                // EndPoint lies more than 1 unit from the start.
                var resultParabola = result as ProfileParabola;

                if (null != resultParabola)
                {
                    // For a parabolic back element, the start is passed as its X distance from the
                    // back parabola's summit.
                    var tempParabola = ProfileParabolaConstructor.CreateTangentParabolaByThruPoint(resultParabola, startPoint.X - resultParabola.SummitPoint.Coordinates.X, this.EndPoint.Value);
                    if (null != tempParabola)
                    {
                        refParaArray = new ProfileParabola[1];
                        refParaArray[0] = tempParabola;
                    }
                    else
                    {
                        refParaArray = new ProfileParabola[0];
                    }

                }
                else
                {
                    refParaArray = ProfileParabolaConstructor.CreateTangentParabolaArrayByThruPoint(result, startPoint, EndPoint.Value);
                }
                if (refParaArray.Length != 0)
                {
                    // The option is derived from the fit: a negative parabola coefficient means
                    // Crest, otherwise Sag.
                    m_solutionSelection.Value = SolutionSelection.Sag;
                    if (refParaArray[0].Coefficient < 0)
                        m_solutionSelection.Value = SolutionSelection.Crest;
                    //if we trimmed it lose right side value
                    if (null != this.Length)
                    {
                        // With a Length given, the curve is lengthened or shortened by the
                        // difference from its projected length. For example, Length 120 and a fit
                        // of 100 add 20, at the end that lies on EndPoint (within 0.01) or
                        // otherwise at the begin.
                        var rightValue = this.Length.Value - refParaArray[0].ProjectedLength;
                        var refParaPoint = refParaArray[0].EndPoint.Coordinates;
                        if (EndPoint.Value.DistanceXY(refParaPoint) < 0.01)
                        {
                            refParaArray[0] = refParaArray[0].ExtendOrTrimEndByParameter(rightValue) as ProfileParabola;
                        }
                        else
                        {
                            refParaArray[0] = refParaArray[0].ExtendOrTrimBeginByParameter(rightValue) as ProfileParabola;
                        }
                    }
                }

            }
            #endregion
            // Same start-height filter as the arc path: a candidate must pass within 0.1 of the
            // projected start, and with two candidates the first match wins.
            if (refParaArray != null)
            {
                if (refParaArray.Length == 1)
                {
                    if (Math.Abs(refParaArray[0].GetYAtX(originalStaX) - originalStaY) < 0.1)
                    {
                        referencePara = refParaArray[0];
                    }
                }
                else if (refParaArray.Length == 2)
                {
                    if (Math.Abs(refParaArray[0].GetYAtX(originalStaX) - originalStaY) < 0.1)
                    {
                        referencePara = refParaArray[0];
                    }
                    else if (Math.Abs(refParaArray[1].GetYAtX(originalStaX) - originalStaY) < 0.1)
                    {
                        referencePara = refParaArray[1];
                    }
                }

            }

            // Orientation as in the arc path: the end nearer the back element becomes the
            // constrained point, and m_isReversed records whether that is the parabola's end
            // point. With no parabola the constrained point is put in error.
            if (null != referencePara)
            {
                var perpendicular = result.ProjectPointOnPerpendicular(referencePara.StartPoint.Coordinates);
                if (Math.Abs(result.ProjectPointOnPerpendicular(referencePara.EndPoint.Coordinates).Offset) > Math.Abs(perpendicular.Offset))
                {
                    m_isReversed.Value = false;
                    this.ConstrainedPoint.SetCoordinates(referencePara.StartPoint.Coordinates);
                }
                else
                {
                    m_isReversed.Value = true;
                    this.ConstrainedPoint.SetCoordinates(referencePara.EndPoint.Coordinates);
                }
            }
            else
                this.ConstrainedPoint.SetError();

            return referencePara;
        }

        #endregion
    }
}
