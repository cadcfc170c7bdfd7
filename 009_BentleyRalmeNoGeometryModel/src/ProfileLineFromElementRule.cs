using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{


    /// <summary>
    /// Initializes a new instance of a profile line through a point forming a specified chord length along a design profile.
    /// </summary>
    public class ProfileLineFromElementRule : ProfileByElementRule
    {
        #region EntryTag

        /// <summary>
        /// Reference table of the port entries of a ProfileLineFromElementRule instance.
        /// </summary>
        public enum EntryTag
        {
            /// <summary>
            /// An entry of type <see cref="PointEntry"/> indicates the start point for the created profile line.
            /// </summary>
            StartPoint = 4,
            /// <summary>
            /// An entry of type <see cref="PointEntry"/> indicates the end point for the created profile line. 
            /// </summary>
            EndPoint = 5,
            /// <summary>
            /// An entry of type <see cref="SlopeEntry"/> indicates the change slope for the created profile line.
            /// </summary>
            DeltaSlope = 6,
            /// <summary>
            /// An entry of type <see cref="DistanceEntry"/> indicates the length for the created profile line.
            /// </summary>
            Length = 7,
            /// <summary>
            /// An entry of type <see cref="PointEntry"/> indicates the snap point on the back component.
            /// </summary>
            BackComponentSnapPoint = 8,
        }

        #endregion

        #region SolutionSelection

        /// <summary>
        /// Reference table of the possible solution direction values for the profile line.
        /// </summary>
        public enum SolutionSelection
        {
            /// <summary>
            /// Indicates the solution direction should be back.
            /// </summary>
            Back = 1,
            /// <summary>
            /// Indicates the solution direction should be ahead.
            /// </summary>
            Ahead = 2,
        }

        #endregion

        #region Member variables

        /// <summary>
        /// Defaults to Back. ConstructTarget overwrites this whenever neither a length nor a delta
        /// slope is set, so the stored value only steers the length-based and slope-based cases.
        /// </summary>
        private OptionEntry<SolutionSelection> m_solutionSelection = new OptionEntry<SolutionSelection>(SolutionSelection.Back);

        #endregion

        #region Not for the public - used via file format

        /// <summary>
        /// Parameterless constructor for the file-format reader; it adds no entries, so every entry
        /// property returns null until the reader fills them.
        /// </summary>
        protected ProfileLineFromElementRule()
        {
        }

        internal static ProfileLineFromElementRule Create()
        {
            return new ProfileLineFromElementRule();
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Constructs a <see cref="ProfileLineFromElementRule"/> with a fully specified topology.
        /// </summary>
        /// <param name="civilModel">Containing Civil DataModel</param>
        /// <param name="referenceProfile">Reference <see cref="CivilModel.ProfileEntity"/> of this definition</param>
        /// <param name="vOffset">Vertical offset of the target profile from the reference profile of this geometry definition.</param>
        /// <param name="startPoint">Starting <see cref="PointEntry"/> for the created <see cref="ConstrainedPointEntity2d"/>.</param>
        /// <param name="endPoint">Ending <see cref="PointEntry"/> for the created <see cref="ConstrainedPointEntity2d"/>.</param>
        ///  <param name="backSnapPoint">Snap <see cref="PointEntry"/> on the back component.</param>
        /// <param name="truncateOption">Reference to the Extend or Trim an Element option to use.</param>
        /// <param name="factory">Reference to a <see cref="BaseProfileEntityFactory"/> that is used to construct the baseline target profile.</param>
        /// <param name="constrainedPointEntity2dFactory">Reference to a <see cref="IConstrainedPointEntity2dFactory"/> that is used to construct the xs.</param>
        public ProfileLineFromElementRule(CivilModel civilModel,
                                           ProfileEntity referenceProfile, DeltaZEntry vOffset,
                                           PointEntry startPoint, PointEntry endPoint, PointEntry backSnapPoint,
                                           OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
                                           BaseProfileEntityFactory factory,
                                           IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory) :
            base(civilModel, referenceProfile, vOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            // Each point is optional and is stored as a shallow copy, so later calls to
            // SetStartPoint or SetEndPoint replace the stored copy rather than the caller's entry.
            if (startPoint != null)
                AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
            if (endPoint != null)
                AddEntry((uint)EntryTag.EndPoint, endPoint.ShallowCopy());
            if (backSnapPoint != null)
                AddEntry((uint)EntryTag.BackComponentSnapPoint, backSnapPoint.ShallowCopy());

            // Geometry is built only after all entries are added, because ConstructTarget reads
            // them.
            this.CreateGeometry(factory, false);
        }
        #endregion
        #region Public Properties

        /// <summary> The starting <see cref="PointEntry"/> </summary>
        public virtual PointEntry StartPoint
        {
            get { return GetEntry((uint)EntryTag.StartPoint) as PointEntry; }
        }

        /// <summary> The ending <see cref="PointEntry"/> </summary>
        public virtual PointEntry EndPoint
        {
            get { return GetEntry((uint)EntryTag.EndPoint) as PointEntry; }
        }

        /// <summary>
        /// The delta slope changing from the <see cref="CivilModel.ProfileEntity"/>
        /// supplied by the previous Rule to that of the target profile.
        /// </summary>
        public virtual SlopeEntry DeltaSlope
        {
            get { return GetEntry((uint)EntryTag.DeltaSlope) as SlopeEntry; }
        }

        /// <summary>
        /// The length of the target profile.
        /// </summary>
        public virtual DistanceEntry Length
        {
            get { return GetEntry((uint)EntryTag.Length) as DistanceEntry; }
        }

        /// <summary>Reference to the Solution Select option.</summary>
        public OptionEntry<ProfileLineFromElementRule.SolutionSelection> SolutionSelect
        {
            get { return m_solutionSelection; }
            set { m_solutionSelection = value; }
        }

        #endregion
        #region Public methods

        /// <summary>
        /// Retrieves the BackComponentSnapPoint for this rule.
        /// </summary>
        public PointEntry BackComponentSnapPoint
        {
            get { return GetEntry((uint)EntryTag.BackComponentSnapPoint) as PointEntry; }
        }

        /// <summary>
        /// Sets the BackComponentSnapPoint for this rule.
        /// </summary>
        /// <param name="point"></param>
        public void SetBackComponentSnapPoint(PointEntry point)
        {
            Entry currentSnapPoint = GetEntry((uint)EntryTag.BackComponentSnapPoint);


            // Add the snap point to the Entry List.
            if (currentSnapPoint == null && point != null)
                AddEntry((uint)EntryTag.BackComponentSnapPoint, point.ShallowCopy());
            // Remove the snap point from the Entry List.
            else if (currentSnapPoint != null && point == null)
                RemoveEntry((uint)EntryTag.BackComponentSnapPoint, currentSnapPoint);
            else if (currentSnapPoint != null && point != null && BackComponentSnapPoint != point)
                ReplaceEntry((uint)EntryTag.BackComponentSnapPoint, BackComponentSnapPoint, point.ShallowCopy());
        }

        /// <summary>
        /// Returns the projected (horizontal) length of the target line, or 0 when the target is
        /// not a single valid ProfileLine.
        /// </summary>
        public double GetLength()
        {
            double length = 0.0;

            ProfileLine line = GetLineGeometry();

            if (line != null)
            {
                length = line.ProjectedLength;
                return length;
            }
            else
            {

                return length;
            }
        }

        /// <summary>
        /// Slope difference between the target line and the back element, or 0 when either is not a
        /// line or parabola. For a parabolic back element, the slope is taken at the line's start
        /// X. Example: a line of slope 0.03 after a back line of slope -0.01 gives 0.04.
        /// </summary>
        public double GetDeltaSlope()
        {
            double deltaSlope = 0.0;

            ProfileLine line = GetLineGeometry();

            ProfileLine backLine = BackProfileEntity.BaseProfileGeometry as ProfileLine;

            if (line != null && backLine != null)
                deltaSlope = line.Slope - backLine.Slope;

            ProfileParabola backPara = BackProfileEntity.BaseProfileGeometry as ProfileParabola;

            if (line != null && backPara != null)
                deltaSlope = line.Slope - backPara.GetSlopeAtX(line.StartPoint.Coordinates.X);

            return deltaSlope;
        }

        /// <summary>
        /// Returns null when the target is invalid, when it is a complex, or when it is any other
        /// element type; only a plain ProfileLine is returned.
        /// </summary>
        public ProfileLine GetLineGeometry()
        {
            if (TargetProfileEntity.State == State.Valid)
            {
                #region 1. Get geometry strings


                LinearElement linearElement = TargetProfileEntity.BaseGeometry;

                if (linearElement is LinearComplex)
                {
                    return null;
                }
                else if (linearElement is ProfileLine)
                {
                    ProfileLine profileLine = linearElement as ProfileLine;

                    return profileLine;
                }
                else
                {
                    return null;
                }
                #endregion
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Sets the Start point for this rule
        /// </summary>
        /// <param name="startPoint">The Start point</param>
        public void SetStartPoint(PointEntry startPoint)
        {
            // Adds the entry if absent, otherwise replaces it when the reference differs. A null
            // argument is dereferenced by ShallowCopy.
            if (GetEntry((uint)EntryTag.StartPoint) == null)
                AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
            else if (StartPoint != startPoint)
                ReplaceEntry((uint)EntryTag.StartPoint, StartPoint, startPoint.ShallowCopy());
        }

        /// <summary>
        /// Sets the End point for this rule
        /// </summary>
        /// <param name="endPoint">The End point</param>
        public void SetEndPoint(PointEntry endPoint)
        {
            if (GetEntry((uint)EntryTag.EndPoint) == null)
                AddEntry((uint)EntryTag.EndPoint, endPoint.ShallowCopy());
            else if (EndPoint != endPoint)
                ReplaceEntry((uint)EntryTag.EndPoint, EndPoint, endPoint.ShallowCopy());
        }

        /// <summary>
        /// Sets the <see cref="SlopeEntry"/> for this rule
        /// </summary>
        /// <param name="deltaSlope">The <see cref="SlopeEntry"/></param>
        public void SetDeltaSlope(SlopeEntry deltaSlope)
        {
            // The slot may hold a DoubleEntry placeholder left by RemoveDeltaSlope, so both entry
            // types are replaced in place.
            Entry currentSlope = GetEntry((uint)EntryTag.DeltaSlope);
            if (currentSlope == null)
                AddEntry((uint)EntryTag.DeltaSlope, deltaSlope.ShallowCopy());
            else if (currentSlope as SlopeEntry != null)
                ReplaceEntry((uint)EntryTag.DeltaSlope, currentSlope as SlopeEntry, deltaSlope.ShallowCopy());
            else if (currentSlope as DoubleEntry != null)
                ReplaceEntry((uint)EntryTag.DeltaSlope, currentSlope as DoubleEntry, deltaSlope.ShallowCopy());
        }

        /// <summary>
        /// Sets the <see cref="DistanceEntry"/> for this rule
        /// </summary>
        /// <param name="length">The <see cref="DistanceEntry"/></param>
        public void SetLength(DistanceEntry length)
        {
            // As with the delta slope, the slot may hold a DoubleEntry placeholder left by
            // RemoveLength.
            Entry currentLength = GetEntry((uint)EntryTag.Length);
            if (currentLength == null)
                AddEntry((uint)EntryTag.Length, length.ShallowCopy());
            else if (currentLength as DistanceEntry != null)
                ReplaceEntry((uint)EntryTag.Length, currentLength as DistanceEntry, length.ShallowCopy());
            else if (currentLength as DoubleEntry != null)
                ReplaceEntry((uint)EntryTag.Length, currentLength as DoubleEntry, length.ShallowCopy());
        }

        /// <summary>
        /// Removes the <see cref="DistanceEntry"/> for this rule
        /// </summary>
        public void RemoveLength()
        {
            // Swaps in a DoubleEntry instead of removing the slot; the Length property then casts
            // to null, so ConstructTarget treats the length as unset.
            if (GetEntry((uint)EntryTag.Length) != null)
                ReplaceEntry((uint)EntryTag.Length, Length, DoubleEntry.Create());
        }

        /// <summary>
        /// Removes the <see cref="SlopeEntry"/> for this rule
        /// </summary>
        public void RemoveDeltaSlope()
        {
            // Same placeholder swap; DeltaSlope then reads as null.
            if (GetEntry((uint)EntryTag.DeltaSlope) != null)
                ReplaceEntry((uint)EntryTag.DeltaSlope, DeltaSlope, DoubleEntry.Create());
        }
        #endregion

        #region CifElement overrides

        /// <summary>
        /// Builds the target line from a corner point on the back element. The length comes from
        /// Length or the end point's X, and the slope comes from DeltaSlope plus the back slope or
        /// from the end point. Returns null when there is no back element or no start point.
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            if (BackProfileEntity == null)
                return null;

            ProfileElement targetGeom = null;

            // Get the back profile
            ProfileElement backProfile = BackProfileEntity.BaseProfileGeometry;
            // The corner elevation and slope are read from this extended copy, so a start X
            // slightly past the ends of the back element still resolves.
            ProfileElement extendenBack = Helpers.ExtendElement(backProfile) as ProfileElement;
            // A snap point on a complex back element selects one sub-element by segment tag and
            // index, and falls back to the extended element when that lookup yields null.
            if (BackComponentSnapPoint != null && BackProfileEntity.BaseProfileGeometry is ProfileComplex)
            {
                Pnt2dToLinElemPositionRule linearPointRule = BackComponentSnapPoint.PointElement.GeometricRule as Pnt2dToLinElemPositionRule;
                if (linearPointRule != null)
                {
                    backProfile = BackElement.GetGeometry(linearPointRule.SegmentTag) as ProfileElement;
                    if (backProfile is ProfileComplex)
                        backProfile = (backProfile as ProfileComplex).GetSubProfileElements()[linearPointRule.SegmentIndex];

                    if (backProfile == null)
                        backProfile = extendenBack;
                    else
                        extendenBack = Helpers.ExtendElement(backProfile) as ProfileElement;
                }
            }

            // Get the offset of the back profile
            if (BackOffset.Value != 0)
                extendenBack = extendenBack.GetOffsetProfile(BackOffset.Value);

            #region 3.The target design profile

            // With no start point, the method returns null without touching ConstrainedPoint.
            if (StartPoint != null)
            {
                // Only X is taken from the start point; Y is forced onto the back profile so the
                // line starts on it.
                DPoint3d cornerPt = StartPoint.Value; // profile line corner point
                cornerPt.Y = extendenBack.GetYAtX(cornerPt.X);

                // Without a Length entry, EndPoint must be set; the signed X difference is used.
                // Example: start X 100 and end X 160 give 60.
                double length;
                if (Length != null)
                    length = Length.Value;
                else
                    length = EndPoint.Value.X - cornerPt.X;

                // Slope
                double backSlope;
                // With DeltaSlope set, the line slope is the back slope at the corner plus the
                // delta. Example: back slope 0.02 plus delta 0.01 gives 0.03.
                if (DeltaSlope != null)
                    backSlope = DeltaSlope.Value + extendenBack.GetSlopeAtX(cornerPt.X);
                else
                {
                    // The sign of the length is flipped for a back solution so that rise over run
                    // keeps the end point's true direction.
                    if (EndPoint.Value.X > cornerPt.X || m_solutionSelection.Value == SolutionSelection.Ahead)
                        backSlope = (EndPoint.Value.Y - cornerPt.Y) / length; // From DeltaZ / DeltaX
                    else
                        backSlope = (EndPoint.Value.Y - cornerPt.Y) / -length;

                }

                // Create a profile line from point and slope
                if (Length == null && DeltaSlope == null)
                {
                    // The geometry created by a point and a slope can create one of two lines
                    // Must check which line to use.
                    m_solutionSelection.Value = SolutionSelection.Ahead;

                    // Two points define the line directly. The start must precede the end in X, so
                    // the points swap when the end lies behind, and the selection records which
                    // side was used.
                    if (EndPoint.Value.X < cornerPt.X)
                    {
                        m_solutionSelection.Value = SolutionSelection.Back;
                        targetGeom = new ProfileLine(EndPoint.Value, cornerPt);
                    }
                    else
                        targetGeom = new ProfileLine(cornerPt, EndPoint.Value);
                }
                else if (m_solutionSelection.Value == SolutionSelection.Back)
                    targetGeom = new ProfileLine(cornerPt, backSlope, -length);
                else
                    targetGeom = new ProfileLine(cornerPt, backSlope, length);

                // Moves the reactive point to the corner so that dependents follow the computed
                // elevation.
                if (targetGeom != null)
                    // Set the reactive point to the corner
                    ConstrainedPoint.SetCoordinates(cornerPt);
                else
                    ConstrainedPoint.SetError();
            }
            #endregion

            return targetGeom;
        }
        #endregion

    }
}
