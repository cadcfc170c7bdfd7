/*
 * Builds a profile line tangent to two profile elements, the back element and the ahead element.
 * ConstructTarget collects candidate tangent lines in one of two ways. When both elements are
 * circular arcs it uses CircularArcsTangentLines; otherwise it takes the candidates from
 * ProfileLineConstructor directly. It then picks one: the only candidate, the candidate whose side
 * pattern matches the stored line position, or the candidate at the 1-based solution index. The
 * chosen line's start and end are written into the back and ahead constrained points, and both
 * points are set in error when no line is chosen.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.FormattingModel;
using Bentley.RalmeNo.LinearGeometry;
using System.Linq;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TMGraphicalFiltersModel;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public class ProfileLineBetweenElementsRule : ProfileTransitionRule
    {
        /// <summary>
        /// Assigned from BackProfileElement and AheadProfileElement on each ConstructTarget call,
        /// and null until the first construction.
        /// </summary>
        private LinearElement m_baseElement1 = null, m_baseElement2 = null;
        /// <summary>
        /// Defaults to One. The value serves as a 1-based index into the candidate list, so One
        /// picks element 0.
        /// </summary>
        private OptionEntry<SolutionSelection> m_solutionSelection = new OptionEntry<SolutionSelection>(SolutionSelection.One);
        /// <summary>
        /// None makes selection fall back to m_solutionSelection. Any other value makes
        /// ConstructTarget match candidates by side pattern instead of by index.
        /// </summary>
        private OptionEntry<LinePosition> m_solutionLinePosition = new OptionEntry<LinePosition>(LinePosition.None);

        /// <summary>
        /// Values start at 1 so that (int)value - 1 is the array index into the candidates.
        /// </summary>
        public enum SolutionSelection
        {
            One = 1,
            Two,
            Three,
            Four
        }

        /// <summary>
        /// The first word is the side of the line's start point and the second the side of its end
        /// point, relative to the line from the back arc centre to the ahead arc centre, as
        /// classified by GetSolutionLinePosition. None serves both as the unset state and as the
        /// result for side values outside the four pairs.
        /// </summary>
        public enum LinePosition
        {
            LeftLeft,
            LeftRight,
            RightRight,
            RightLeft,
            None
        }

        private enum EntryTag
        {
            BackComponentSnapPoint = 3,
            AheadComponentSnapPoint
        }

        protected ProfileLineBetweenElementsRule()
        { }

        internal static ProfileLineBetweenElementsRule Create()
        {
            return new ProfileLineBetweenElementsRule();
        }

        /// <summary>
        /// Snap points are stored as shallow copies under their own tags, while transitionSolution
        /// is kept as the same object the caller passed. CreateGeometry is called only after the
        /// entries and the solution selection are in place.
        /// </summary>
        public ProfileLineBetweenElementsRule(CivilModel civilModel, LinearEntity2d backReference, DeltaZEntry backOffset, LinearEntity2d aheadReference, DeltaZEntry aheadOffset, PointEntry backSnapPoint, PointEntry aheadSnapPoint, OptionEntry<SolutionSelection> transitionSolution, 
                                              OptionEntry<TransitionExtendOrTrimElementOption> truncateOption, BaseProfileEntityFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, backReference, backOffset, new TransitionDefinition(), aheadReference, aheadOffset, new TransitionDefinition(), truncateOption, constrainedPointEntity2dFactory)
        {
            if (backSnapPoint != null)
            {
                PointEntry backComponentSnapPointToUse = backSnapPoint.ShallowCopy() as PointEntry;
                AddEntry((uint)EntryTag.BackComponentSnapPoint, backComponentSnapPointToUse);
            }

            if (aheadSnapPoint != null)
            {
                PointEntry aheadComponentSnapPointToUse = aheadSnapPoint.ShallowCopy() as PointEntry;
                AddEntry((uint)EntryTag.AheadComponentSnapPoint, aheadComponentSnapPointToUse);
            }

            m_solutionSelection = transitionSolution;

            CreateGeometry(factory, false);
        }

        public LinearElement BaseElement1 { get { return m_baseElement1; } }
        public LinearElement BaseElement2 { get { return m_baseElement2; } }
        public OptionEntry<SolutionSelection> SolutionSelect { get { return m_solutionSelection; } set { m_solutionSelection = value; } }
        public OptionEntry<LinePosition> SolutionLinePosition { get { return m_solutionLinePosition; } set { m_solutionLinePosition = value; } }

        /// <summary>
        /// Converts the solution currently chosen by index into its side pattern. Afterwards
        /// ConstructTarget finds the line by that pattern, so the choice no longer depends on the
        /// order of the candidates. The result is None when the elements are not both arcs or the
        /// index is out of range.
        /// </summary>
        public void SetSolutionLinePosition()
        {
            SolutionLinePosition.Value = SetInitialSolutionLinePosition();
        }

        /// <summary>
        /// Returns null, after setting both constrained points in error, when either element is
        /// null, no tangent line exists, or the selection matches no candidate.
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {
            m_baseElement1 = BackProfileElement;
            m_baseElement2 = AheadProfileElement;
            
            ProfileElement[] circularArcsTangentLines = null;
            ProfileElement profileLine = null;

            CircularArc circularArc1 = m_baseElement1 as CircularArc;
            CircularArc circularArc2 = m_baseElement2 as CircularArc;

            // Arc pairs get the routine that tries both signs of each radius, while other non-null
            // pairs use the general constructor's candidates unchanged.
            if (circularArc1 != null && circularArc2 != null)
            {
                circularArcsTangentLines = CircularArcsTangentLines(circularArc1, circularArc2);
            }
            else if (m_baseElement1 != null && m_baseElement2 != null)
            {
                var lines = ProfileLineConstructor.CreateLineTangentToTwoElements(m_baseElement1 as ProfileElement, m_baseElement2 as ProfileElement);

                circularArcsTangentLines = lines;
            }

            if (circularArcsTangentLines != null)
            {
                // A single candidate is taken regardless of the stored selection or line position.
                if (circularArcsTangentLines.Length == 1)
                {
                    profileLine = circularArcsTangentLines[0];
                }
                else if (circularArcsTangentLines.Length >= 2)
                {
                    // A solution index above the number of found solutions leaves no line, so the
                    // constrained points are marked in error.
                    if (m_solutionLinePosition.Value != LinePosition.None)
                    {
                        // Recomputes the arc candidates itself. For elements that are not both
                        // arcs it returns null, which leads to the error branch below.
                        profileLine = this.GetSelectedSolutionLine();
                    }
                    else
                    {
                        // Example: selection Three with four candidates takes element 2.
                        if ((int)m_solutionSelection.Value <= circularArcsTangentLines.Length)
                            profileLine = circularArcsTangentLines[((int)m_solutionSelection.Value) - 1];
                    }
                }
            }

            // The line's start goes to the back constrained point and its end to the ahead
            // constrained point.
            if (profileLine != null)
            {
                AheadElementConstrainedPoint.SetCoordinates(profileLine.EndPoint.Coordinates);
                BackElementConstrainedPoint.SetCoordinates(profileLine.StartPoint.Coordinates);
            }
            else
            {
                AheadElementConstrainedPoint.SetError();
                BackElementConstrainedPoint.SetError();
            }

            return profileLine;
        }

        /// <summary>
        /// Makes two copies of each arc from its centre and radius, one with the radius as given
        /// and one with it negated. It collects tangent lines for the four pairings in a fixed
        /// order: given/given, given/negated, negated/given, negated/negated. A line whose start
        /// and end match, in XY, a line already found is skipped, so the 1-based solution index
        /// counts distinct lines in that order.
        /// </summary>
        public ProfileElement[] CircularArcsTangentLines(CircularArc backArc, CircularArc aheadArc)
        {
            List<ProfileElement> solutionList = new List<ProfileElement>();

            ProfileCircularArc backArcPlus = ProfileCircularArcConstructor.CreateCircularArcByParameters(backArc.CenterPoint, backArc.Radius, -backArc.Radius, backArc.Radius);
            ProfileCircularArc backArcMinus = ProfileCircularArcConstructor.CreateCircularArcByParameters(backArc.CenterPoint, -backArc.Radius, -backArc.Radius, backArc.Radius);
            ProfileCircularArc aheadArcPlus = ProfileCircularArcConstructor.CreateCircularArcByParameters(aheadArc.CenterPoint, aheadArc.Radius, -aheadArc.Radius, aheadArc.Radius);
            ProfileCircularArc aheadArcMinus = ProfileCircularArcConstructor.CreateCircularArcByParameters(aheadArc.CenterPoint, -aheadArc.Radius, -aheadArc.Radius, aheadArc.Radius);

            var temp1 = ProfileLineConstructor.CreateLineTangentToTwoElements(backArcPlus, aheadArcPlus);
            AddTangentLines(temp1, ref solutionList);

            var temp2 = ProfileLineConstructor.CreateLineTangentToTwoElements(backArcPlus, aheadArcMinus);
            AddTangentLines(temp2, ref solutionList);

            var temp3 = ProfileLineConstructor.CreateLineTangentToTwoElements(backArcMinus, aheadArcPlus);
            AddTangentLines(temp3, ref solutionList);

            var temp4 = ProfileLineConstructor.CreateLineTangentToTwoElements(backArcMinus, aheadArcMinus);
            AddTangentLines(temp4, ref solutionList);

            return solutionList.ToArray();
        }

        /// <summary>
        /// Builds a reference line from the back arc centre to the ahead arc centre and returns the
        /// first candidate whose side pattern equals SolutionLinePosition. Returns null when none
        /// match or the elements are not both arcs.
        /// </summary>
        private ProfileElement GetSelectedSolutionLine()
        {
            CircularArc arc1 = BackProfileElement as CircularArc;
            CircularArc arc2 = AheadProfileElement as CircularArc;

            if (arc1 != null && arc2 != null)
            {
                ProfileLine pline = new ProfileLine(arc1.CenterPoint, arc2.CenterPoint);

                foreach (var item in CircularArcsTangentLines(arc1, arc2))
                {
                    if (GetSolutionLinePosition(item, pline) == SolutionLinePosition.Value)
                    {
                        return item;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Example: with SolutionSelection Three and only two distinct candidates the index is out
        /// of range, so None is returned before any array access.
        /// </summary>
        private LinePosition SetInitialSolutionLinePosition()
        {
            CircularArc arc1 = BackProfileElement as CircularArc;
            CircularArc arc2 = AheadProfileElement as CircularArc;

            if (arc1 != null && arc2 != null)
            {
                ProfileLine pline = new ProfileLine(arc1.CenterPoint, arc2.CenterPoint);
                var solutions = CircularArcsTangentLines(arc1, arc2);
                if ((int)m_solutionSelection.Value > solutions.Length)
                {
                    return LinePosition.None;
                }
                var selectedSolution = solutions[(int)m_solutionSelection.Value - 1];

                return GetSolutionLinePosition(selectedSolution, pline);
            }

            return LinePosition.None;
        }

        /// <summary>
        /// Null or empty input adds nothing. Each line is appended only if no line with matching
        /// endpoints is already in the list, including lines added earlier from the same array.
        /// </summary>
        private void AddTangentLines(ProfileElement[] rValues, ref List<ProfileElement> solutionList)
        {
            if (rValues != null && rValues.Length != 0)
            {
                for (var i = 0; i < rValues.Length; i++)
                {
                    if (!CheckIfTangentLineExists(solutionList, rValues[i]))
                    {
                        solutionList.Add(rValues[i]);
                    }
                }
            }
        }

        /// <summary>
        /// Compares start with start and end with end, so a line with the same endpoints in reverse
        /// order counts as different. Null entries in the list are skipped.
        /// </summary>
        private bool CheckIfTangentLineExists(List<ProfileElement> list, ProfileElement profileElement)
        {
            var newStartPoint = profileElement.StartPoint.Coordinates;
            var newEndPoint = profileElement.EndPoint.Coordinates;

            foreach (LinearElement item in list)
            {
                if (item != null)
                {
                    if (item.StartPoint.Coordinates.EqualsXY(newStartPoint) && item.EndPoint.Coordinates.EqualsXY(newEndPoint))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Each endpoint's SideOfLine2d result is read as 1 or -1, with 1 reported as Right and -1
        /// as Left. Example: a start of -1 and an end of 1 give LeftRight. Any other combination
        /// yields None.
        /// </summary>
        private LinePosition GetSolutionLinePosition(ProfileElement profileElement, ProfileLine pLine)
        {
            int sideOfLine1 = BCMath.SideOfLine2d(profileElement.StartPoint.Coordinates.X, profileElement.StartPoint.Coordinates.Y, pLine.StartPoint.Coordinates.X, pLine.StartPoint.Coordinates.Y, pLine.EndPoint.Coordinates.X, pLine.EndPoint.Coordinates.Y);
            int sideOfLine2 = BCMath.SideOfLine2d(profileElement.EndPoint.Coordinates.X, profileElement.EndPoint.Coordinates.Y, pLine.StartPoint.Coordinates.X, pLine.StartPoint.Coordinates.Y, pLine.EndPoint.Coordinates.X, pLine.EndPoint.Coordinates.Y);

            if (sideOfLine1 == 1 & sideOfLine2 == 1)
                return LinePosition.RightRight;

            if (sideOfLine1 == -1 & sideOfLine2 == 1)
                return LinePosition.LeftRight;

            if (sideOfLine1 == -1 & sideOfLine2 == -1)
                return LinePosition.LeftLeft;

            if (sideOfLine1 == 1 & sideOfLine2 == -1)
                return LinePosition.RightLeft;

            return LinePosition.None;
        }
    }
}
