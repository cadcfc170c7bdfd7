/*
 * Builds a list of points spaced along a linear reference element and feeds them to the base rule
 * as its geometry. The constructor creates a constrained point target on the reference element,
 * registers the distance, offset and rotation entries, stores the option entries, and then creates
 * the target. CreateGeometry calls CreateEqualSpacePointsAlongLinearElement, which trims the
 * element between the start and end distances in StartStop mode, strokes it according to the
 * spacing option, and offsets each stroked point. The entries are outputs as well as inputs: the
 * point count is written back in every spacing mode except NumberOfPoints, and some branches
 * overwrite Interval with the spacing actually used.
 */
using Bentley.RalmeNo.Framework;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using System.Linq;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Point rule whose points follow a linear element, unlike EqualSpacePointRule, which works
    /// between two fixed points.
    /// </summary>
    public class EqualSpacePointAlongElementRule : BaseEqualSpacedPointRule
    {
        /// <summary>
        /// Key for the reference element that the constructor registers as mandatory.
        /// </summary>
        private enum ReferenceTag
        {
            ReferencedElement = 0
        }
        
        /// <summary>
        /// Key for the constrained point target; the ConstrainedPoint getter reads it back with the
        /// same value.
        /// </summary>
        private enum TargetTag
        {
            ConstrainedPoint = 1
        }

        #region Members
        /// <summary>
        /// Set by CreateGeometry only when at least one point is produced, so an empty result
        /// leaves the previous first and last points in place.
        /// </summary>
        private PointEntry m_firstPoint;
        private PointEntry m_lastPoint;
        /// <summary>
        /// Defaults to NumberOfPoints spacing and StartStop start; the public constructor replaces
        /// both with the caller's option entries, stored as given and not passed through
        /// ShallowCopy.
        /// </summary>
        private OptionEntry<EqualSpacePointAlongElementSpacingOption> m_spacing = new OptionEntry<EqualSpacePointAlongElementSpacingOption>(EqualSpacePointAlongElementSpacingOption.NumberOfPoints);
        private OptionEntry<EqualSpacePointRuleController.StartMethod> m_startMethod = new OptionEntry<EqualSpacePointRuleController.StartMethod>(EqualSpacePointRuleController.StartMethod.StartStop);
        private BoolEntry m_isCardinalPoint = new BoolEntry(false);

        #endregion Members

        /// <summary>
        /// Used by Create; it leaves every entry unset, which CheckIntegrity reports as missing.
        /// </summary>
        protected EqualSpacePointAlongElementRule()
        { }

        internal static EqualSpacePointAlongElementRule Create()
        {
            return new EqualSpacePointAlongElementRule();
        }

        /// <summary>
        /// Order matters: the constrained point target is created first because ReferenceElement
        /// resolves through it, and CreateTarget runs last, after every entry is in place.
        /// </summary>
        public EqualSpacePointAlongElementRule(IPointOrderedListFactory factory,
                                                 LinearEntity2d elementReference,
                                                 IntegerEntry numOfPoints,
                                                 DistanceEntry interval,
                                                 DistanceAlongEntry startDistance,
                                                 DistanceAlongEntry endDistance,
                                                 OffsetEntry offset,
                                                 BoolEntry isCardinalPoint,
                                                 IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory,
                                                 OptionEntry<EqualSpacePointAlongElementSpacingOption> spacingOption,
                                                 OptionEntry<EqualSpacePointRuleController.StartMethod> startMethodOption,
                                                 DirectionEntry rotation)
        {
            // Links this rule to elementReference through a constrained point at the origin,
            // stored under tag 1.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPoint, this, elementReference, new DPoint3d(0.0, 0.0, 0.0), true);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, elementReference);
            AddEntry((uint)EntryTag.Interval, interval.ShallowCopy());
            AddEntry((uint)EntryTag.StartDistance, startDistance.ShallowCopy());
            AddEntry((uint)EntryTag.EndDistance, endDistance.ShallowCopy());
            AddEntry((uint)EntryTag.Offset, offset.ShallowCopy());
            AddEntry((uint)EntryTag.Rotation, rotation.ShallowCopy());
            // These four are kept as the caller's instances, so later changes made through the
            // caller's references reach this rule.
            m_numberOfPoints = numOfPoints;
            m_spacing = spacingOption;
            m_startMethod = startMethodOption;
            m_isCardinalPoint = isCardinalPoint;
           
            CreateTarget(factory);
        }

        /// <summary>
        /// The first call adds the entry; later calls replace it only when != reports a different
        /// entry, and either way the stored entry comes from value.ShallowCopy(). The setters below
        /// follow the same add-or-replace pattern.
        /// </summary>
        public void SetInterval(DistanceEntry value)
        {
            if (GetEntry((uint)EntryTag.Interval) == null)
            {
                AddEntry((uint)EntryTag.Interval, value.ShallowCopy());
                return;
            }

            if (Interval != value)
                ReplaceEntry((uint)EntryTag.Interval, Interval, value.ShallowCopy());
        }
        public void SetStartDistance(DistanceAlongEntry value)
        {
            if (GetEntry((uint)EntryTag.StartDistance) == null)
            {
                AddEntry((uint)EntryTag.StartDistance, value.ShallowCopy());
                return;
            }

            if (StartDistance!= value)
                ReplaceEntry((uint)EntryTag.StartDistance, StartDistance, value.ShallowCopy());
        }

        public void SetEndDistance(DistanceAlongEntry value)
        {
            if (GetEntry((uint)EntryTag.EndDistance) == null)
            {
                AddEntry((uint)EntryTag.EndDistance, value.ShallowCopy());
                return;
            }

            if (EndDistance!= value)
                ReplaceEntry((uint)EntryTag.EndDistance, EndDistance, value.ShallowCopy());
        }

        public void SetEndPoint(PointEntry endPoint)
        {
            if (GetEntry((uint)EntryTag.EndPoint) == null)
            {
                AddEntry((uint)EntryTag.EndPoint, endPoint.ShallowCopy());
                return;
            }

            if (EndPoint != endPoint)
                ReplaceEntry((uint)EntryTag.EndPoint, EndPoint, endPoint.ShallowCopy());
        }

        public void SetStartPoint(PointEntry startPoint)
        {
            if (GetEntry((uint)EntryTag.StartPoint) == null)
            {
                AddEntry((uint)EntryTag.StartPoint, startPoint.ShallowCopy());
                return;
            }

            if (StartPoint != startPoint)
                ReplaceEntry((uint)EntryTag.StartPoint, StartPoint, startPoint.ShallowCopy());
        }

        /// <summary>
        /// The (object) cast makes the null test a reference check; an existing BoolEntry is
        /// changed in place, so every holder of that entry sees the new value.
        /// </summary>
        public void SetCardinalPoint(bool val)
        {
            if ((object)CardinalPoint == null)
            {
                CardinalPoint = new BoolEntry(val);
                return;
            }

            CardinalPoint.Value = val;
        }
        
       
        public OffsetEntry Offset
        {
            // Reads the entry table, so it returns null until an Offset entry has been added.
            get { return (OffsetEntry)GetEntry((uint)EntryTag.Offset); }
            set { m_offset = value; }
        }
        public void SetOffset(OffsetEntry value)
        {
            if (GetEntry((uint)EntryTag.Offset) == null)
            {
                AddEntry((uint)EntryTag.Offset, value.ShallowCopy());
                return;
            }

            if (Offset != value)
                ReplaceEntry((uint)EntryTag.Offset, Offset, value.ShallowCopy());
        }
        public OptionEntry<EqualSpacePointAlongElementSpacingOption> Spacing
        {
            get { return m_spacing; }
            set { m_spacing = value; }
        }
        public OptionEntry<EqualSpacePointRuleController.StartMethod> StartMethod
        {
            get { return m_startMethod; }
            set { m_startMethod = value; }
        }
        public BoolEntry CardinalPoint
        {
            get { return m_isCardinalPoint; }
            set { m_isCardinalPoint = value; }
        }

        public void SetRotation( DirectionEntry rotationEntry)
        {
            if (GetEntry((uint)EntryTag.Rotation) == null)
            {
                AddEntry((uint)EntryTag.Rotation, rotationEntry.ShallowCopy());
                return;
            }

            if (Rotation != rotationEntry)
                ReplaceEntry((uint)EntryTag.Rotation, Rotation, rotationEntry.ShallowCopy());
        }


        public LinearEntity2d ReferenceElement
        {
            // Dereferences ConstrainedPoint, so the constrained point target must exist before
            // this is read.
            get
            {
                return ConstrainedPoint.BaseElement;
            }
        }
        public ConstrainedPointEntity2d ConstrainedPoint
        {
            get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint); }
        }


        #region BaseElement and Target implementation
        /// <summary>
        /// Trims and strokes the reference element, records the first and last points, and then
        /// syncs the point count.
        /// </summary>
        protected override IList<DPoint3d> CreateGeometry()
        {
            List<DPoint3d> points = new List<DPoint3d>();
            LinearElement referenceLinearElement = ReferenceElement.BaseGeometry;
            CreateEqualSpacePointsAlongLinearElement(out points);
            if (points.Count >= 1)
            {
                m_firstPoint = new PointEntry(PointEntity2d.Create(points[0]), false);
                m_lastPoint = new PointEntry(PointEntity2d.Create(points[points.Count - 1]), false);
            }
            
            // In the Even, Interval and MaxInterval modes the count follows from the spacing, so
            // it is stored back for consumers; for example, 4 stroked points set NumberOfPoints to
            // 4.
            if (!(Spacing.Value == EqualSpacePointAlongElementSpacingOption.NumberOfPoints))
            {
                   NumberOfPoints.Value = points.Count;            
            }
            return points;
        }
        
        /// <summary>
        /// Returns an empty list when nothing can be stroked: a non-positive interval in an
        /// interval-based mode, a zero-length element, a point count below 1 in NumberOfPoints
        /// mode, or a spacing value that matches no branch.
        /// </summary>
        private void CreateEqualSpacePointsAlongLinearElement(out System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d> points)
        {
            points = new System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d>();
            
            LinearPointCollection pointCollection = null;
            LinearElement linearElementInput = this.ReferenceElement.BaseGeometry;

            // Trimming happens only in StartStop mode with start < end. Example: length 100, start
            // 10, end 70 gives endDistance 30; trimming 30 off the end and then 10 off the begin
            // leaves the 60-long portion from 10 to 70.
            if (
                linearElementInput != null &&
                this.StartDistance != null && this.EndDistance != null &&
                this.StartDistance.Value != this.EndDistance.Value &&
                this.StartDistance.Value < this.EndDistance.Value &&
                this.StartMethod.Value == EqualSpacePointRuleController.StartMethod.StartStop)
            {
                double endDistance = this.ReferenceElement.BaseGeometry.Length - this.EndDistance.Value;
                linearElementInput = linearElementInput.ExtendOrTrimEnd(-endDistance);
                linearElementInput = linearElementInput.ExtendOrTrimBegin(-this.StartDistance.Value);
            }

            // Falls back to the untrimmed Geometry when BaseGeometry is null or trimming returned
            // null.
            if (linearElementInput == null)
                linearElementInput = this.ReferenceElement.Geometry;

            // The interval-based modes cannot step with an interval of 0 or less, so they produce
            // no points; NumberOfPoints mode ignores Interval here.
            if (Interval.Value <= 0 && Spacing.Value != EqualSpacePointAlongElementSpacingOption.NumberOfPoints)
                return;

            if (!(linearElementInput.Length > 0))
                return;

                
            if (Spacing.Value == EqualSpacePointAlongElementSpacingOption.NumberOfPoints)
            {
                // One point is placed at the midpoint of each segment (BySegment complex) or of
                // the whole element, never at the ends.
                if (this.m_numberOfPoints.Value == 1)
                {
                    GetPointsAlongElementIfNumberOfPointIsOne(linearElementInput, linearElementInput.Length, ref pointCollection);
                }
                else if (this.m_numberOfPoints.Value > 1)
                {
                    // A complex in BySegment mode is divided into n-1 parts by StrokeByDivisor;
                    // otherwise it steps by length/(n-1). Example: length 90 with n = 4 gives a
                    // step of 30 and points at 0, 30, 60 and 90.
                    if ((linearElementInput as LinearComplex) != null)
                    {
                        if (this.StartMethod.Value == EqualSpacePointRuleController.StartMethod.BySegment)
                        {
                            int overrideNumOfPoints = this.m_numberOfPoints.Value - 1;
                            pointCollection = linearElementInput.StrokeByDivisor(overrideNumOfPoints);
                        }
                        else
                        {
                            var intervalValue = linearElementInput.Length / (this.m_numberOfPoints.Value - 1);
                            pointCollection = linearElementInput.StrokeByStep(intervalValue, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.Increment);
                        }
                    }
                    CircularArc circular = linearElementInput as CircularArc;
                    if (circular != null)
                    {
                        int divisorValue = this.m_numberOfPoints.Value;
                        // A full circle is divided into n parts and any other arc into n-1; for
                        // example, n = 5 on an open arc gives divisor 4.
                        if (circular.SweepAngle != 2 * Math.PI)
                        {
                            divisorValue = this.m_numberOfPoints.Value - 1;
                        }
                        pointCollection = linearElementInput.StrokeByDivisor(divisorValue);
                    }
                    // Other element types, lines included, use divisor n-1, and Interval is
                    // overwritten with the resulting spacing; length 100 with n = 5 sets Interval
                    // to 25.
                    if ((linearElementInput as Bentley.RalmeNo.LinearGeometry.LinearComplex) == null && circular == null)
                    {
                        int PlusDivisorValue = this.m_numberOfPoints.Value - 1;
                        pointCollection = linearElementInput.StrokeByDivisor(PlusDivisorValue);
                        Interval.Value = linearElementInput.Length / PlusDivisorValue;
                    }
                }
            }
            else if (Spacing.Value == EqualSpacePointAlongElementSpacingOption.Even)
            {
                // The as-cast result is dereferenced without a null check, so Even spacing expects
                // the reference to be a LinearEntity2dInPlan.
                LinearEntity2dInPlan alignment = this.ReferenceElement as LinearEntity2dInPlan;
                if (alignment.StationingEntity != null)
                {
                    StationingEntity s = alignment.StationingEntity;
                    // Stroking starts at the first station that is a multiple of Interval, so the
                    // points fall on even stations; when the start station is nonzero and
                    // CardinalPoint is set, the element's own start point is inserted as well.
                    DPoint3d evenStationPoint = GetEvenStationPoint(s.StartStation, linearElementInput);
                    pointCollection = linearElementInput.ExtendOrTrimBeginByPoint(evenStationPoint).StrokeByStep(Interval.Value, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.Increment);
                    if (s.StartStation != 0d && this.CardinalPoint.Value)
                    {
                        pointCollection.InsertPoint(linearElementInput.StartPoint.Coordinates, false);
                    }

                    
                }
                else
                {
                    pointCollection = linearElementInput.StrokeByStep(Interval.Value, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.Increment);
                }
                // Drops a final point that ends a short remainder segment, unless CardinalPoint is
                // set.
                DeleteLastPointIfNotValid(ref pointCollection, linearElementInput, Interval.Value);
            }
            else if (Spacing.Value == EqualSpacePointAlongElementSpacingOption.Interval)
            {
                LinearComplex linearComplex = linearElementInput as LinearComplex;
                // Each sub-element is stroked on its own, so the spacing restarts at each segment
                // start. The accumulated last point is deleted before merging because the next
                // segment's stroke begins at that same junction.
                if (linearComplex != null && this.StartMethod.Value == EqualSpacePointRuleController.StartMethod.BySegment)
                {
                    foreach (var element in linearComplex.GetSubLinearElements())
                    {
                        var pointsByStep = element.StrokeByStep(Interval.Value, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.Increment);

                        if (pointCollection != null && pointCollection.Count > 0)
                        {
                            Helper.NearEqualXY(pointCollection[pointCollection.Count - 1], pointsByStep[0], 0.00001);
                            pointCollection.DeletePointByIndex(pointCollection.Count - 1);
                            pointCollection.Merge(pointsByStep);
                        }
                        else
                        {
                            pointCollection = pointsByStep;
                        }
                    }
                }
                else
                {
                    pointCollection = linearElementInput.StrokeByStep(Interval.Value, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.Increment);
                }

                DeleteLastPointIfNotValid(ref pointCollection, linearElementInput, Interval.Value);
            }
            else if (Spacing.Value == EqualSpacePointAlongElementSpacingOption.MaxInterval)
            {
                // MaxInterval uses EqualDistance stroking, and the arc, complex and other-type
                // cases are tested independently.
                CircularArc circular = linearElementInput as CircularArc;
                if (circular != null)
                {
                    pointCollection = linearElementInput.StrokeByStep(Interval.Value, StrokingByStepMethod.EqualDistance);
                }
                var linearComplex = linearElementInput as LinearComplex;
                if (linearComplex != null)
                {
                    if (this.StartMethod.Value == EqualSpacePointRuleController.StartMethod.BySegment)
                    {
                        foreach (var element in (linearElementInput as LinearComplex).GetSubLinearElements())
                        {
                            var pointsByStep = element.StrokeByStep(Interval.Value, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.EqualDistance);

                            if (pointCollection != null && pointCollection.Count > 0)
                            {
                                // Unlike Interval mode, this merge keeps each junction point from
                                // both neighbouring segments.
                                pointCollection.Merge(pointsByStep);
                            }
                            else
                            {
                                pointCollection = pointsByStep;
                            }
                        }
                    }
                    else
                    {
                        pointCollection = linearElementInput.StrokeByStep(Interval.Value, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.EqualDistance);
                    }
                }

                if (circular == null && linearComplex == null)
                {
                    pointCollection = linearElementInput.StrokeByStep(Interval.Value, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.EqualDistance);
                    // Interval becomes the spacing actually produced, measured between the first
                    // two points; for example, points at 0 and 25 set it to 25. Indexing [1]
                    // requires at least two stroked points.
                    Interval.Value = Helper.DistanceBetweenPoints(pointCollection[0], pointCollection[1]);
                }
            }
            
            // Reached when no branch assigned a collection.
            if (pointCollection == null)
                return;

            foreach (LinearPoint point in pointCollection)
            {
                // Each point is offset at its parameter on the trimmed element, so the offset is
                // perpendicular to the portion actually stroked.
                var offsetLinearPoint = linearElementInput.GetPointAtParameterOffset(point.Parameter, this.Offset.Value);
                var temPoint = new DPoint3d(offsetLinearPoint.Coordinates.X, offsetLinearPoint.Coordinates.Y, offsetLinearPoint.Coordinates.Z);
                points.Add(temPoint);
            }
        }

        /// <summary>
        /// If NumberOfPoints == 1, we get divide LinearElement in half
        /// and return a single point in middle
        /// </summary>
        /// <param name="points"></param>
        private void GetPointsAlongElementIfNumberOfPointIsOne(LinearElement linearElement, double intervalValue, ref LinearPointCollection points)
        {
            // Stroking a piece with a step of half its length yields its start, middle and end.
            // Index 2 is removed before index 0 so that the middle point keeps a valid index; for
            // example, length 40 gives 0, 20 and 40, and 20 is kept.
            if (linearElement as LinearComplex != null && this.StartMethod.Value == EqualSpacePointRuleController.StartMethod.BySegment)
            {
                points = new LinearPointCollection(new DPoint3d[0], linearElement);
                foreach (LinearElement element in (linearElement as LinearComplex).GetNestedSubLinearElements())
                {
                    List<DPoint3d> pointCollection = null;
                    pointCollection = StrokeByStep(element, element.Length / 2, StrokingByStepMethod.Increment);
                    pointCollection.RemoveAt(2);
                    pointCollection.RemoveAt(0);
                    points.InsertPoint(pointCollection[0], false);                    
                }
            }
            else
            {
                // The caller passes the element length as intervalValue, so the step is half the
                // element.
                points = linearElement.StrokeByStep(intervalValue / 2, Bentley.RalmeNo.LinearGeometry.StrokingByStepMethod.Increment);
                points.DeletePointByIndex(2);
                points.DeletePointByIndex(0);
            }
        }

        /// <summary>
        /// Returns the point where the first multiple of Interval is reached along the element, or
        /// the element start when startStation is already a multiple.
        /// </summary>
        private DPoint3d GetEvenStationPoint(double startStation, LinearElement element)
        {
            DPoint3d startPoint = element.StartPoint.Coordinates;
            if (startStation >= 0)
            {
                // Example: start station 1030 with interval 50 gives remainder 30 and beVal 1030 -
                // 30 + 50 - 1030 = 20, so the point lies 20 along the element, at station 1050.
                double remainder = startStation % this.Interval.Value;
                double beVal = startStation - remainder + this.Interval.Value - startStation;
                if (remainder != 0)
                {
                    double[] distances = new double[] { Math.Abs(beVal) };
                    
                    LinearPointCollection points = element.StrokeByDistances(distances);
                    if (points.Count > 0)
                    {
                        startPoint = points.Item(0).Coordinates;
                    }
                }
            }
            else
            {
                // Example: start station -130 with interval 50 gives remainder 30 and beVal |-130
                // + 30| - 130 = -30; Math.Abs makes that 30 along the element, at station -100.
                double remainder = Math.Abs(startStation) % this.Interval.Value;
                double beVal = Math.Abs(startStation + remainder) - Math.Abs(startStation);
                if (remainder != 0)
                {
                    double[] distances = new double[] { Math.Abs(beVal) };
                    startPoint = element.StrokeByDistances(distances).Item(0).Coordinates;
                }
            }
            return startPoint;
        }

        /// <summary>
        /// Collections with fewer than two points, and all collections when CardinalPoint is set,
        /// are left unchanged. Otherwise the last point is removed when the final gap differs from
        /// the interval by more than 0.001. Element types other than Line, LinearComplex and
        /// CircularArc are never trimmed.
        /// </summary>
        private void DeleteLastPointIfNotValid(ref LinearPointCollection pointCollection, LinearElement element, double interval)
        {
            if (pointCollection.Count < 2)
            {
                return;
            }
            if (!CardinalPoint.Value)
            {
                var closedLine = element as Bentley.RalmeNo.LinearGeometry.Line;
                var linearComplex = element as Bentley.RalmeNo.LinearGeometry.LinearComplex;
                if (closedLine != null || linearComplex != null)
                {
                    LinearPoint lastPoint = pointCollection[pointCollection.Count - 1];
                    // Lines and complexes compare the straight distance between the last two
                    // points; with interval 20 on a length of 90, the final gap of 10 fails the
                    // test and the last point is dropped.
                    double dist = Math.Abs(Helper.DistanceBetweenPoints(pointCollection[pointCollection.Count - 2], lastPoint));
                    if (Math.Abs(dist - Math.Abs(interval)) > .001)
                    {
                        pointCollection.DeletePointByIndex(pointCollection.Count - 1);
                    }
                    
                }
                else
                {
                    var closed = element as CircularArc;
                    if (closed != null)
                    {
                        DPoint3d centerPoint = closed.CenterPoint;
                        LinearPoint lastPoint = pointCollection[pointCollection.Count - 1];
                        LinearPoint standBeforePoint = pointCollection[pointCollection.Count - 2];
                        // Arcs compare the arc length of a counter-clockwise arc with the
                        // element's radius through the last two points, because the chord is
                        // shorter than a full step measured along the curve.
                        var centerLinePre = CircularArc.Create4(standBeforePoint.Coordinates, lastPoint.Coordinates, closed.Radius, Hand.CounterClockwise).Length;
                        var centerLine = Math.Abs(centerLinePre) - Math.Abs(interval);
                        var compareTolerance = .001;
                        if ( Math.Abs(centerLine) > compareTolerance)
                        {
                            pointCollection.DeletePointByIndex(pointCollection.Count - 1);
                        }                        
                    }
                }
            }
        }

        /// <summary>
        /// Converts a stroke result to plain coordinates and returns an empty list when the stroke
        /// returns null.
        /// </summary>
        private List<DPoint3d> StrokeByStep(LinearElement element, double strokeValue, StrokingByStepMethod method)
        {
            List<DPoint3d> resoultList = new List<DPoint3d>();
            LinearPointCollection pointCollection = element.StrokeByStep(strokeValue, method);
            if (pointCollection != null)
            {
                foreach (LinearPoint point in pointCollection)
                {
                    resoultList.Add(point.Coordinates);
                }
            }
            return resoultList;
        }
        /// <summary>
        /// Same conversion for stroking by divisor.
        /// </summary>
        private List<DPoint3d> StrokeByDivisor(LinearElement element, int divisor)
        {
            List<DPoint3d> resoultList = new List<DPoint3d>();
            LinearPointCollection pointCollection = element.StrokeByDivisor(divisor);
            if (pointCollection != null)
            {
                foreach (LinearPoint point in pointCollection)
                {
                    resoultList.Add(point.Coordinates);
                }
            }
            return resoultList;
        }
        
        
        /// <summary>
        /// Each missing item is logged separately with true as the first AddLog argument.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (ConstrainedPoint == null)
                report.AddLog(true, this, " : Missing ConstrainedPoint.");
            if (ReferenceElement == null)
                report.AddLog(true, this, " : Missing ReferenceElement.");
            if (Interval == null)
                report.AddLog(true, this, " : Missing Interval.");
            if (Offset == null)
                report.AddLog(true, this, " : Missing Offset.");
        }
        #endregion
    }
}
