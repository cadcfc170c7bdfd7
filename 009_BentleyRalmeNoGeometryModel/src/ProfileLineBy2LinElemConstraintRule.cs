/*
 * Builds a profile line tangent to two profile elements, each optionally offset, and picks among
 * the tangent candidates the one nearest two constrained points. The constructor places one
 * constrained point on each element at a given nearest point, makes the first the target origin,
 * stores the offset and angle entries and builds the target. ConstructLine computes the candidates
 * and then moves both constrained points onto the chosen line's ends, so each rebuild measures
 * from the last solution.
 */
using System;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.FormattingModel;
using Bentley.ECSystem;
using Bentley.Logging;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    public class ProfileLineBy2LinElemConstraintRule : ProfileLineRule
    {
        public enum EntryTag
        {
            OffsetToFirst = 1,
            AngleToFirst,
            OffsetToSecond,
            AngleToSecond
        }

        private enum TargetTag : uint
        {
            /// <summary>
            /// StartPoint and EndPoint look the two constrained points up again by these tag
            /// values.
            /// </summary>
            ConstrainedPoint1 = 12,
            ConstrainedPoint2 = 13
        }

        private DPoint3d m_nearestPoint1 = new DPoint3d(0, 0);
        private DPoint3d m_nearestPoint2 = new DPoint3d(0, 0);
        private static ILogger m_logger;

        protected ProfileLineBy2LinElemConstraintRule()
        { }

        internal static ProfileLineBy2LinElemConstraintRule Create()
        {
            return new ProfileLineBy2LinElemConstraintRule();
        }

        /// <summary>
        /// Only the first constrained point is kept, as the target origin. The second is not held
        /// in a field, and EndPoint finds it by its tag. ConstructTargets runs last, once both
        /// points and all four entries exist.
        /// </summary>
        public ProfileLineBy2LinElemConstraintRule(CivilModel civilModel, ProfileEntity element1, DPoint3d nearestPoint1, ProfileEntity element2, DPoint3d nearestPoint2, OffsetEntry offsetToFirst, AngleEntry angleToFirst, OffsetEntry offsetToSecond, AngleEntry angleToSecond, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel)
        {
            ConstrainedPointEntity2d origin = constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPoint1, this, element1, nearestPoint1, true);
            SetTargetOriginPoint(origin);

            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPoint2, this, element2, nearestPoint2, true);

            AddEntry((uint)EntryTag.OffsetToFirst, offsetToFirst);
            AddEntry((uint)EntryTag.AngleToFirst, angleToFirst);
            AddEntry((uint)EntryTag.OffsetToSecond, offsetToSecond);
            AddEntry((uint)EntryTag.AngleToSecond, angleToSecond);

            ConstructTargets();
        }

        /// <summary>
        /// Null when the start constrained point is missing or its base element is not a
        /// ProfileEntity, and AheadElement behaves the same way for the end point.
        /// </summary>
        public ProfileEntity BackElement
        {
            get
            {
                ConstrainedPointEntity2d startPoint = StartPoint;
                return (startPoint == null) ? null : startPoint.BaseElement as ProfileEntity;
            }
        }

        public ProfileEntity AheadElement
        {
            get
            {
                ConstrainedPointEntity2d endPoint = EndPoint;
                return (endPoint == null) ? null : endPoint.BaseElement as ProfileEntity;
            }
        }

        public double OffsetToFirstValue { get { return BackOffset.Value; } }
        public OffsetEntry BackOffset { get { return (OffsetEntry)GetEntry((uint)EntryTag.OffsetToFirst); } }
        public double angleToFirstValue { get { return AngleToFirst.Value; } }
        public AngleEntry AngleToFirst { get { return (AngleEntry)GetEntry((uint)EntryTag.AngleToFirst); } }
        public double OffsetToSecondValue { get { return ((OffsetEntry)GetEntry((uint)EntryTag.OffsetToSecond)).Value; } }
        public OffsetEntry AheadOffset { get { return (OffsetEntry)GetEntry((uint)EntryTag.OffsetToSecond); } }
        public ConstrainedPointEntity2d EndPoint { get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint2); } }
        public ConstrainedPointEntity2d StartPoint { get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint1); } }
        public double AngleToSecondValue { get { return AngleToSecond.Value; } }
        public AngleEntry AngleToSecond { get { return (AngleEntry)GetEntry((uint)EntryTag.AngleToSecond); } }

        /// <summary>
        /// The logger is static, so it is created once and shared by all instances. It is named
        /// after the runtime type of whichever instance reads it first.
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(GetType().ToString());
                }

                return m_logger;
            }
        }

        internal override Bentley.RalmeNo.GeometryModel.PointEntity2d OriginPointEntity
        {
            get
            {
                return this.TargetEntity as PointEntity2d;
            }
        }

        /// <summary>
        /// Throws when either referenced element is missing, but returns null when both exist and
        /// one of them is not Valid. A zero offset uses the element's geometry unchanged.
        /// </summary>
        protected override ProfileLine ConstructLine()
        {
            if (BackElement == null || AheadElement == null)
            {
                throw new Exception("Null referenced element");
            }
            if (BackElement.State != State.Valid || AheadElement.State != State.Valid)
            {
                return null;
            }

            ProfileElement backElementGeometry = BackElement.ProfileGeometry;
            ProfileElement aheadElementGeometry = AheadElement.ProfileGeometry;

            if (BackOffset.Value != 0)
                backElementGeometry = backElementGeometry.GetOffsetProfile(BackOffset.Value);

            if (AheadOffset.Value != 0)
                aheadElementGeometry = aheadElementGeometry.GetOffsetProfile(AheadOffset.Value);

            ProfileLine[] candidateSolutionLines = null;
            
            candidateSolutionLines = ProfileLineConstructor.CreateLineTangentToTwoElements(backElementGeometry, aheadElementGeometry);
            if (candidateSolutionLines == null)
                return null;

            // Scores each candidate by the smaller of its start-to-StartPoint and end-to-EndPoint
            // distances and keeps the lowest score. The strict comparison keeps the earlier
            // candidate on ties. Example: d1 5 and d2 2 score 2, while d1 3 and d2 4 score 3, so
            // the first candidate is chosen.
            double minDistance = Double.MaxValue;
            ProfileLine bestSolutionLine = null;

            foreach (var pLine in candidateSolutionLines)
            {   
                double d1 = BCMath.Distance2d(pLine.StartPoint.Coordinates.X, pLine.StartPoint.Coordinates.Y, StartPoint.Coordinates.X, StartPoint.Coordinates.Y);
                double d2 = BCMath.Distance2d(pLine.EndPoint.Coordinates.X, pLine.EndPoint.Coordinates.Y, EndPoint.Coordinates.X, EndPoint.Coordinates.Y);
                double tempMin = Math.Min(d1, d2);

                if (tempMin < minDistance)
                {
                    bestSolutionLine = pLine;
                }

                minDistance = Math.Min(minDistance, tempMin);
            }

            // Reached when the candidate array is empty.
            if (bestSolutionLine == null)
                return null;

            // Moving the constrained points onto this solution makes the next rebuild prefer the
            // candidate nearest to it.
            SetNearestPoints(bestSolutionLine.StartPoint.Coordinates, bestSolutionLine.EndPoint.Coordinates);

            return bestSolutionLine;
        }

        public void SetNearestPoints(DPoint3d startPoint, DPoint3d endPoint)
        {
            this.StartPoint.SetCoordinates(startPoint);
            this.EndPoint.SetCoordinates(endPoint);
        }

        public override void ReverseRule(object element)
        {
            base.ReverseRule(element);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
    }
}
