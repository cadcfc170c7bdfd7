/*
 * Edits the interval definition rule of a 2D linear entity, one interval at a time, and splits the
 * entity with gaps. The constructor picks the base entity and its rule, then SetEntries caches the
 * interval's controlling points, marker tags and start and end positions. Every method that
 * changes the rule's extend or trim markers calls SetEntries again so these caches follow the
 * rule. Neighbouring intervals are found by walking the rule's markers in list order and matching
 * the cached tags. The gap methods keep their two markers and two points in fields, so later calls
 * can reverse, restore or re-validate the same gap.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class IntervalDefinitionRuleController : DomainObjectController
        {
        #region Fields

        /// <summary>
        /// Set once in the constructor from the entity's geometric model.
        /// </summary>
        private CivilModel m_civilModel;

        /// <summary>
        /// The rule being edited. It comes from the base entity's interval definition, and the
        /// constructor creates one when the base entity has none.
        /// </summary>
        private IntervalDefinitionRule m_currentRule;

        /// <summary>
        /// Point entity that controls the interval start. It is non-null only while the start
        /// method is ByPoint, and SetEntries refreshes it.
        /// </summary>
        private PointEntity2d m_startPoint;

        private PointEntity2d m_endPoint;

        /// <summary>
        /// Filled lazily by StartDistanceEntry. SetEntries never clears it, so after the first read
        /// the same entry is returned.
        /// </summary>
        private SignedDistanceEntry m_startDistanceEntry;

        private SignedDistanceEntry m_endDistanceEntry;
        
        /// <summary>
        /// Parameter positions on the base geometry that bound the interval. With no interval
        /// entity they are 0 and the base length.
        /// </summary>
        private double m_startPosition;

        private double m_endPosition;

        /// <summary>
        /// Tags of the markers that open and close this interval. The previous and next interval
        /// lookups search for these tags.
        /// </summary>
        private int m_startMarkerTag;

        private int m_endMarkerTag;

        /// <summary>
        /// The interval sub-entity being edited. It is null when the controller was built on a base
        /// entity with no interval selected, and the first extend or trim setter assigns it.
        /// </summary>
        private LinearEntity2d m_intervalLinearEntity;

        private LinearEntity2d m_baseLinearEntity;

        /// <summary>
        /// Markers of the gap made by the gap methods. Both must be set before the reverse or
        /// restore methods are called.
        /// </summary>
        private IntervalMarkerDefinition m_holeStartMarker; //GapBegin

        private IntervalMarkerDefinition m_holeEndMarker; //GapEnd

        /// <summary>
        /// Point entities that defined the gap, kept so the gap can be flipped, restored or turned
        /// into distances.
        /// </summary>
        private PointEntity2d m_holeStartPoint;

        private PointEntity2d m_holeEndPoint;

        #endregion

        #region Constructors

        /// <summary>
        /// An entity that has a base entity is an interval, so its base's rule is edited and it
        /// becomes the current interval. Otherwise the entity is the base, no interval is selected,
        /// and a rule is added to it when it has none.
        /// </summary>
        public IntervalDefinitionRuleController(LinearEntity2d linearEntity)
            {
            m_civilModel = linearEntity.GeometricSpace.GeometricModel.CivilModel;

            if (linearEntity.BaseLinearEntity2d != null)
                {
                m_intervalLinearEntity = linearEntity;
                m_baseLinearEntity = linearEntity.BaseLinearEntity2d;
                // Assumes the base of an interval already carries an interval definition.
                m_currentRule = m_baseLinearEntity.IntervalDefinition.Rule;
                }
            else
                {
                m_baseLinearEntity = linearEntity;
                if (linearEntity.IntervalDefinition == null)
                    m_currentRule = m_baseLinearEntity.AddIntervalDefinition();
                else
                    m_currentRule = linearEntity.IntervalDefinition.Rule;
                }


            // Fills the cached points, tags and positions before any property is read.
            SetEntries();
            }
        #endregion
        
        public static IntervalDefinitionRuleController GetForRule(IntervalDefinitionRule rule)
            {
            // Builds the controller from the rule's base entity, so the new controller has no
            // current interval.
            return new IntervalDefinitionRuleController(rule.IntervalDefinition.BaseLinearEntity2d);
            }

        private IntervalDefinitionRule CurrentRule
            {
            get { return m_currentRule; }
            }


        /// <summary>
        /// Wraps the controlling point entity when there is one. Otherwise it builds a new entry at
        /// the start coordinates of the interval geometry, or of the base geometry when no interval
        /// is selected.
        /// </summary>
        public PointEntry StartPointEntry
            {
            get 
                {
                return m_startPoint != null 
                    ? new PointEntry(m_startPoint, false) 
                    : (IntervalLinearEntity2d != null
                    ? PointEntry.CreateInTwoDSpace(IntervalLinearEntity2d.GeometricSpace as TwoDSpace, IntervalLinearEntity2d.BaseGeometry.StartPoint.Coordinates)
                    : PointEntry.CreateInTwoDSpace(BaseLinearEntity2d.GeometricSpace as TwoDSpace, BaseLinearEntity2d.BaseGeometry.StartPoint.Coordinates));
                }
            }

        public PointEntity2d HoleStartPoint
            {
            get { return m_holeStartPoint; }
            }

        public PointEntity2d HoleEndPoint
            {
            get { return m_holeEndPoint; }
            }

        /// <summary>
        /// Returns the cached entry if there is one. Otherwise it reads the rule's start distance
        /// for the interval, and uses 0.0 when there is no interval or no distance parameter.
        /// </summary>
        public SignedDistanceEntry StartDistanceEntry
            {
            get
                {
                if (m_startDistanceEntry != null)
                    return m_startDistanceEntry;

                if (this.IntervalLinearEntity2d != null)
                    {
                        SignedDistanceParameter s = this.CurrentRule.GetStartDistanceParameterForInterval(IntervalLinearEntity2d);
                        if (s != null)
                            m_startDistanceEntry = new SignedDistanceEntry(s);
                    }
                if (m_startDistanceEntry == null)
                    m_startDistanceEntry = new SignedDistanceEntry(0.0);


                return m_startDistanceEntry;
                }
            }

        /// <summary>
        /// Works the same way as StartDistanceEntry, using the rule's end distance parameter.
        /// </summary>
        public SignedDistanceEntry EndDistanceEntry
            {
            get
                {
                if (m_endDistanceEntry != null)
                    return m_endDistanceEntry;

                if (this.IntervalLinearEntity2d != null)
                    {
                    SignedDistanceParameter s = this.CurrentRule.GetEndDistanceParameterForSubLinearEntity(IntervalLinearEntity2d);
                    if (s != null)
                        m_endDistanceEntry = new SignedDistanceEntry(s);
                    }
                if (m_endDistanceEntry == null)
                    m_endDistanceEntry = new SignedDistanceEntry(0.0);


                return m_endDistanceEntry;
                }
            }


        /// <summary>
        /// Mirrors StartPointEntry, using end coordinates.
        /// </summary>
        public PointEntry EndPointEntry
            {
            get 
                {
                return m_endPoint != null 
                    ? new PointEntry(m_endPoint, false) 
                    : (IntervalLinearEntity2d != null 
                    ? PointEntry.CreateInTwoDSpace(IntervalLinearEntity2d.GeometricSpace as TwoDSpace, IntervalLinearEntity2d.BaseGeometry.EndPoint.Coordinates)
                    : PointEntry.CreateInTwoDSpace(BaseLinearEntity2d.GeometricSpace as TwoDSpace, BaseLinearEntity2d.BaseGeometry.EndPoint.Coordinates));
                }
            }

        public LinearEntity2d BaseLinearEntity2d
            {
            get { return m_baseLinearEntity; }
            }

        public LinearEntity2d IntervalLinearEntity2d
            {
            get { return m_intervalLinearEntity; }
            }

        /// <summary>
        /// Both bounds are inclusive. With cached positions 10 and 40, a point whose parameter is
        /// 40 is on the interval, while 40.1 or 9.9 is not.
        /// </summary>
        public bool IsOnInterval(DPoint3d pnt)
            {
            double position = Bentley.RalmeNo.GeometryModel.Helpers.GetExtendOrTrimParameter(BaseLinearEntity2d.BaseGeometry, pnt);
            if (position < m_startPosition)
                return false;
            if (position > m_endPosition)
                return false;

            return true;
            }

        /// <summary>
        /// Accepts a point on the interval, or a point in the gaps on either side. The lower bound
        /// is the previous interval's end and the upper bound is the next interval's start, and the
        /// first or last interval has no bound on that side. Example: the previous interval ends at
        /// 5, this one spans 10 to 40, and the next starts at 50; then 45 passes, 55 fails and 3
        /// fails.
        /// </summary>
        public bool IsPointValidOnOrBetweenIntervals(DPoint3d pnt)
            {
            if (IsOnInterval(pnt))
                return true;

            double positionOnElement = this.PositionOnBaseElement(pnt);

            // The IsFirstInterval and IsLastInterval checks guard the position getters below,
            // which throw when there is no neighbour.
            if (!this.IsFirstInterval)
                {
                if (positionOnElement < this.PreviousIntervalEndPosition)
                    return false;
                }

            if (!this.IsLastInterval)
                {
                if (positionOnElement > this.NextIntervalStartPosition)
                    return false;
                }
           
            return true;
            }

        public double PositionOnBaseElement(DPoint3d pnt)
        {
            return Bentley.RalmeNo.GeometryModel.Helpers.GetExtendOrTrimParameter(BaseLinearEntity2d.BaseGeometry, pnt);
        }

        /// <summary>
        /// Projects the point to a parameter on the base geometry, then converts that parameter to
        /// a distance along the geometry.
        /// </summary>
        public double DistanceAlongBaseElement(DPoint3d pnt)
            {
            double paramaer = this.PositionOnBaseElement(pnt);

            return BaseLinearEntity2d.BaseGeometry.GetDistanceFromParameter(paramaer);
            }

       
        /// <summary>
        /// The rule is read-only only when it has a civil model and that model is inactive or the
        /// rule state is Activate. A rule with no civil model stays editable.
        /// </summary>
        public bool IsRuleReadOnly
            {
            get { return (this.CurrentRule.CivilModel != null) && ((this.CurrentRule.CivilModel.IsActive == false) || (this.CurrentRule.RuleState == Bentley.RalmeNo.Objects.RuleManagement.RuleState.Activate)); }
            }


        #region IntervalInformation
       
        /// <summary>
        /// There is a previous interval when an Off marker comes before this interval's start tag.
        /// </summary>
        public bool IsFirstInterval
            {
            get { return this.LastOffInterval == null; }
            }

        /// <summary>
        /// There is a next interval when an On marker follows the Off marker that carries this
        /// interval's end tag.
        /// </summary>
        public bool IsLastInterval
            {
            get { return this.NextOnInterval == null; }
            }


        /// <summary>
        /// Adds the distance along the base geometry to the distance on its extension, then tests
        /// whether the sum is within 0.0001 of 0 or of the length. Example: with length 100, a sum
        /// of 99.99995 counts as an end point.
        /// </summary>
        public bool IsEndPoint(DPoint3d pnt)
            {
            LinearPoint lp = this.BaseLinearEntity2d.BaseGeometry.ProjectPointOnPerpendicular(pnt);

            double dist = lp.DistanceAlong + lp.DistanceOnExtension;

            if (Math.Abs(dist) < 0.0001 || Math.Abs(dist - this.BaseLinearEntity2d.BaseGeometry.Length) < 0.0001)
                return true;

            return false;
            }
       
        /// <summary>
        /// False with no current interval. True when the start is taken from another element's
        /// start or end point.
        /// </summary>
        public bool IsStartPointControlledByElementRule
            {
            get 
                {
                if (this.IntervalLinearEntity2d == null)
                    return false;

                IntervalMarkerDefinition.ExtendOrTrimMethod extendOrTrimMethod = this.CurrentRule.GetStartExtendOrTrimMethodForLinearEntity(IntervalLinearEntity2d);

                return extendOrTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint || extendOrTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint; 
                }
            }

        /// <summary>
        /// True for signed distances measured either from the start or from the end.
        /// </summary>
        public bool IsIntervalStartControlledByDistanceParameter
            {
            get
                {
                if (this.IntervalLinearEntity2d == null)
                    return false;


                IntervalMarkerDefinition.ExtendOrTrimMethod extendTrimMethod = this.CurrentRule.GetStartExtendOrTrimMethodForLinearEntity(IntervalLinearEntity2d);

                return extendTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance || extendTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance;
                }
            }

        public bool IsIntervalStartControlledByPointElement
            {
            get 
                {
                if (this.IntervalLinearEntity2d == null)
                    return false;

                IntervalMarkerDefinition.ExtendOrTrimMethod extendOrTrimMethod = this.CurrentRule.GetStartExtendOrTrimMethodForLinearEntity(IntervalLinearEntity2d);

                return extendOrTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
                }
            }

        /// <summary>
        /// The end-side checks read the rule's end method for the interval. Each returns false when
        /// there is no interval.
        /// </summary>
        public bool IsIntervalEndControlledByDistanceParameter
            {
            get
                {
                if (this.IntervalLinearEntity2d == null)
                    return false;


                IntervalMarkerDefinition.ExtendOrTrimMethod extendTrimMethod = this.CurrentRule.GetEndExtendOrTrimMethodForInterval(IntervalLinearEntity2d);

                return extendTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance || extendTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance;
                }
            }

        /// <summary>
        /// True only for BySignedEndDistance, meaning the distance is measured from the element's
        /// end.
        /// </summary>
        public bool IsIntervalEndDistanceIsFromEndElement
            {
            get 
                {
                if (this.IntervalLinearEntity2d == null)
                    return false;

                IntervalMarkerDefinition.ExtendOrTrimMethod extendTrimMethod = this.CurrentRule.GetEndExtendOrTrimMethodForInterval(IntervalLinearEntity2d);
                return extendTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance;
                }
            }

        public bool IsIntervalEndControlledByPointElement
            {
            get
                {
                if (this.IntervalLinearEntity2d == null)
                    return false;

                IntervalMarkerDefinition.ExtendOrTrimMethod extendOrTrimMethod = this.CurrentRule.GetEndExtendOrTrimMethodForInterval(IntervalLinearEntity2d);

                return extendOrTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
                }
            }

        /// <summary>
        /// Returns null when no interval is selected. Otherwise it returns the element the rule
        /// uses for the interval start.
        /// </summary>
        public LinearEntity2d StartPointControlingElement
            {
            get 
                {
                if (this.IntervalLinearEntity2d == null)
                    return null;

                return this.CurrentRule.GetStartLinearEntity2dForInterval(IntervalLinearEntity2d);
                }
            }

        public bool IsEndPointControlledByElementRule
            {
            get 
                {
                if (this.IntervalLinearEntity2d == null)
                    return false;

                IntervalMarkerDefinition.ExtendOrTrimMethod extendOrTrimMethod = this.CurrentRule.GetEndExtendOrTrimMethodForInterval(IntervalLinearEntity2d);

                return extendOrTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint || extendOrTrimMethod == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint; 
                }
            }

        public LinearEntity2d EndPointControlingElement
            {
            get 
                {
                if (this.IntervalLinearEntity2d == null)
                    return null;

                return this.CurrentRule.GetEndLinearEntity2dForInterval(IntervalLinearEntity2d);
                }
            }

        /// <summary>
        /// Walks the markers in order and stops at the marker with the start tag, remembering the
        /// last Off marker seen before it. The result is null when there is no interval, no
        /// definition or no earlier Off marker.
        /// </summary>
        private IntervalMarker LastOffInterval
            {
            get 
                {
                IntervalMarker result = null;


                IntervalDefinition intervals = CurrentRule.IntervalDefinition;
                if (IntervalLinearEntity2d != null && intervals != null)
                    {
                    int startMarkerTag = m_startMarkerTag;

                    foreach (IntervalMarker marker in intervals.Intervals)
                        {
                        if (marker.MarkerTag == startMarkerTag)
                            break;

                        if (marker.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                            result = marker;

                        }

                    }


                return result;
                }
            }

        /// <summary>
        /// Same walk as LastOffInterval, but it remembers the last On marker.
        /// </summary>
        private IntervalMarker LastOnInterval
            {
            get
                {
                IntervalMarker result = null;


                IntervalDefinition intervals = CurrentRule.IntervalDefinition;
                if (IntervalLinearEntity2d != null && intervals != null)
                    {
                    int startMarkerTag = m_startMarkerTag;

                    foreach (IntervalMarker marker in intervals.Intervals)
                        {
                        if (marker.MarkerTag == startMarkerTag)
                            break;

                        if (marker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                            result = marker;

                        }

                    }


                return result;
                }
            }
        

        /// <summary>
        /// Throws through the throwing policy when there is no previous interval, so callers should
        /// check IsFirstInterval first.
        /// </summary>
        public double PreviousIntervalEndPosition
            {
            get 
                {
                IntervalMarker result = this.LastOffInterval;

                if (result != null)
                    return result.Position;

                throw Bentley.Exceptions.ThrowingPolicy.Apply(new InvalidOperationException("There is no previous interval..."));
                }
            }

        public double PreviousIntervalStartPosition
            {
            get
                {
                IntervalMarker result = this.LastOnInterval;

                if (result != null)
                    return result.Position;

                throw Bentley.Exceptions.ThrowingPolicy.Apply(new InvalidOperationException("There is no previous interval..."));
                }
            }

        /// <summary>
        /// Finds the Off marker that carries the end tag, then returns the first On marker after
        /// it. Example: with markers On(1) Off(2) On(3) Off(4) and end tag 2, the result is On(3).
        /// With no match the result is null.
        /// </summary>
        private IntervalMarker NextOnInterval
            {
            get 
                {
                IntervalMarker result = null;

                bool endMarkerTagFound = false;
                IntervalDefinition intervals = CurrentRule.IntervalDefinition;
                if (IntervalLinearEntity2d != null && intervals != null)
                    {
                    int endMarkerTag = m_endMarkerTag;

                    foreach (IntervalMarker marker in intervals.Intervals)
                        {
                        if (marker.MarkerTag == endMarkerTag && marker.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                            endMarkerTagFound = true;

                        else if ((marker.MarkerType == IntervalDefinition.IntervalMarkerType.On) && endMarkerTagFound)
                            {
                            result = marker;
                            break;
                            }

                        }

                    }


                return result;
                }
            }

        /// <summary>
        /// Returns the first Off marker after this interval's On-tagged end marker. When none is
        /// found, the result is null.
        /// </summary>
        private IntervalMarker NextOffInterval
            {
            // Its result feeds NextIntervalEndPosition.
            get
                {
                IntervalMarker result = null;

                bool endMarkerTagFound = false;
                IntervalDefinition intervals = CurrentRule.IntervalDefinition;
                if (IntervalLinearEntity2d != null && intervals != null)
                    {
                    int endMarkerTag = m_endMarkerTag;

                    foreach (IntervalMarker marker in intervals.Intervals)
                        {
                        if (marker.MarkerTag == endMarkerTag && marker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                            endMarkerTagFound = true;

                        else if ((marker.MarkerType == IntervalDefinition.IntervalMarkerType.Off) && endMarkerTagFound)
                            {
                            result = marker;
                            break;
                            }

                        }

                    }


                return result;
                }
            }

        /// <summary>
        /// Throws when no such marker is found.
        /// </summary>
        public double NextIntervalEndPosition
            {
            get 
                {
                IntervalMarker result = this.NextOffInterval;

                if (result != null)
                    return result.Position;

                throw Bentley.Exceptions.ThrowingPolicy.Apply(new InvalidOperationException("There is no next interval..."));
                }
            }

        /// <summary>
        /// Throws when there is no next interval, so callers should check IsLastInterval first.
        /// </summary>
        public double NextIntervalStartPosition
            {
            get
                {
                IntervalMarker result = this.NextOnInterval;

                if (result != null)
                    return result.Position;

                throw Bentley.Exceptions.ThrowingPolicy.Apply(new InvalidOperationException("There is no next interval..."));
                }
            }

        /// <summary>
        /// With an interval, this is the position of the end marker found by tag. If no marker has
        /// that tag, it falls back to the interval geometry's ParameterDifference. With no
        /// interval, it is the base length.
        /// </summary>
        public double GetPositionOfEnd()
            {
            if (IntervalLinearEntity2d != null)
                {
                IntervalMarker marker = CurrentRule.IntervalDefinition.GetEndIntervalMarkerByTag(m_endMarkerTag);

                if (marker != null)
                    return marker.Position;

                return IntervalLinearEntity2d.BaseGeometry.ParameterDifference;
                }

            return BaseLinearEntity2d.BaseGeometry.Length;
            }
       
        /// <summary>
        /// Compares with the near-equal tolerance of ComparisonHelpers rather than exactly.
        /// </summary>
        public bool IsPositionOnStart(double distance)
            {
            return ComparisonHelpers.DistancesNearEqual(distance, m_startPosition);
            }

        public bool IsPositionOnEnd(double distance)
            {
            return ComparisonHelpers.DistancesNearEqual(distance, m_endPosition);
            }

        #endregion



        #region Setting Extend/Trim Points


        /// <summary>
        /// With a current interval, only that interval's start is changed. Otherwise a begin marker
        /// with tag 1 is added to the base, and the first interval it produces becomes current.
        /// Either way the caches are refreshed.
        /// </summary>
        public void SetStartExtendTrimPoint(PointEntity2d pointEntity)
            {
            if (IntervalLinearEntity2d != null)
                CurrentRule.SetIntervalStartEntity(IntervalLinearEntity2d, pointEntity);
            else
                {
                CurrentRule.SetBeginIntervalMarker(new IntervalMarkerDefinition(this.BaseLinearEntity2d, pointEntity, 1), true);
                this.m_intervalLinearEntity = this.BaseLinearEntity2d.GetIntervalAt(0);
                }

            SetEntries();
            }


        /// <summary>
        /// Same flow as SetStartExtendTrimPoint, but the start is set by a signed distance.
        /// </summary>
        public void SetStartExtendTrimDistance(SignedDistanceParameter distance)
            {
            if (IntervalLinearEntity2d != null)
                CurrentRule.SetIntervalStartEntity(IntervalLinearEntity2d, distance);
            else
                {
                CurrentRule.SetBeginIntervalMarker(new IntervalMarkerDefinition(this.BaseLinearEntity2d, distance, true, 1), true);
                this.m_intervalLinearEntity = this.BaseLinearEntity2d.GetIntervalAt(0);
                }

            SetEntries();
            }

        /// <summary>
        /// The marker definition's flag is the inverse of isFromEnd, so a distance measured from
        /// the end passes false.
        /// </summary>
        public void SetEndExtendTrimDistance(SignedDistanceParameter distance, bool isFromEnd)
            {
            if (IntervalLinearEntity2d != null)
                CurrentRule.SetIntervalEndEntity(IntervalLinearEntity2d, distance, isFromEnd);
            else
                {
                CurrentRule.SetEndIntervalMarker(new IntervalMarkerDefinition(this.BaseLinearEntity2d, distance, !isFromEnd, 1));
                this.m_intervalLinearEntity = this.BaseLinearEntity2d.GetIntervalAt(0);
                }

            SetEntries();

            }

        /// <summary>
        /// With a current interval, the point sets that interval's end, passing false as the final
        /// argument. Otherwise an end marker with tag 1 is added and the first interval becomes
        /// current.
        /// </summary>
        public void SetEndExtendTrimPoint(PointEntity2d pointEntity)
            {
            if (IntervalLinearEntity2d != null)
                CurrentRule.SetIntervalEndEntity(IntervalLinearEntity2d, pointEntity, false);
            else
                {
                CurrentRule.SetEndIntervalMarker(new IntervalMarkerDefinition(this.BaseLinearEntity2d, pointEntity, 1));
                this.m_intervalLinearEntity = this.BaseLinearEntity2d.GetIntervalAt(0);
                }
            
            SetEntries();
            }

        /// <summary>
        /// These queries go to the base entity's interval definition, by position or by distance
        /// within tol, and are true when a matching marker exists.
        /// </summary>
        public bool IsStartIntervalMarkerAtPosition(double position)
            {
            return (BaseLinearEntity2d.IntervalDefinition.GetStartIntervalMarkerByPosition(position) != null);
            }
     
        public bool IsStartIntervalMarkerAtDistance(double distance, double tol)
            {
            return (BaseLinearEntity2d.IntervalDefinition.GetStartIntervalMarkerByDistance(distance, tol) != null);
            }

        public bool IsEndIntervalMarkerAtPosition(double position)
            {
            return (BaseLinearEntity2d.IntervalDefinition.GetEndIntervalMarkerByPosition(position) != null);
            }

        public bool IsEndIntervalMarkerAtDistance(double distance, double tol)
            {
            return (BaseLinearEntity2d.IntervalDefinition.GetEndIntervalMarkerByDistance(distance, tol) != null);
            }

        /// <summary>
        /// Swaps the interval's markers in the rule, then refreshes the caches so the points and
        /// positions match the swapped ends.
        /// </summary>
        public void SwitchEndPoints()
            {
            this.CurrentRule.SwitchIntervalMarkers(IntervalLinearEntity2d);
            SetEntries();
            }

        #endregion




        #region Creating Gaps
        /// <summary>
        /// Creates a gap as defined by the two input points.
        /// </summary>
        public void SetGapPoints(PointEntity2d startPointEntity, PointEntity2d endPointEntity, bool evaluateIntervals)
            {
            // The tag is 1 when the base has no interval definition, and the next free tag
            // otherwise. The end marker gets the next tag unless both points are the same entity,
            // in which case both markers share one tag. Example: with next free tag 7, the start
            // gets 7 and the end gets 8.
            int tagId = -1;
            if (BaseLinearEntity2d.IntervalDefinition == null)
                tagId = 1;
            else
                tagId = BaseLinearEntity2d.IntervalDefinition.NextAvailableTagId;

            m_holeStartMarker = new IntervalMarkerDefinition(this.BaseLinearEntity2d, startPointEntity, tagId);

            if (startPointEntity != endPointEntity)
                tagId++;

            m_holeEndMarker = new IntervalMarkerDefinition(this.BaseLinearEntity2d, endPointEntity, tagId);

            // The gap's end marker is stored as a begin marker and its start as an end marker, so
            // the gap closes the interval before it and opens the next one. Only the second call
            // passes evaluateIntervals.
            CurrentRule.SetBeginIntervalMarker(m_holeEndMarker, false);
            CurrentRule.SetEndIntervalMarker(m_holeStartMarker, evaluateIntervals);


            // Kept for ReverseGapFromEndToStartPoint, RestoreGapFromStartToEndPoint and
            // ValidateGap.
            m_holeStartPoint = startPointEntity;
            m_holeEndPoint = endPointEntity;
            }

        /// <summary>
        /// Sets the start first, then the end. Each call reuses the tag of a gap marker that
        /// already exists.
        /// </summary>
        public void SetGapByDistances(double startDistance, double endDistance)
            {
            SetGapStartByDistance(new SignedDistanceParameter(startDistance));
            SetGapEndByDistance(new SignedDistanceParameter(endDistance));
            }


        /// <summary>
        /// When a gap start marker exists, its tag is reused and the rule interests tied to its
        /// entity are removed, so the new distance marker replaces the old one instead of adding
        /// another.
        /// </summary>
        private void SetGapStartByDistance(SignedDistanceParameter startDistance)
            {
            int tagId = -1;
            if (BaseLinearEntity2d.IntervalDefinition == null)
                tagId = 1;
            else
                tagId = BaseLinearEntity2d.IntervalDefinition.NextAvailableTagId;

            if (m_holeStartMarker != null)
                {
                tagId = m_holeStartMarker.IntervalTag;
                CurrentRule.RemoveEndReferenceIntervalMarkerDefinitionRuleInterests(m_holeStartMarker.Entity);
                }


            m_holeStartMarker = new IntervalMarkerDefinition(this.BaseLinearEntity2d, startDistance, true, tagId);
            // Passes false here. The end side below uses the one-argument overload.
            CurrentRule.SetEndIntervalMarker(m_holeStartMarker, false);
            }

        /// <summary>
        /// Mirrors SetGapStartByDistance for the gap end, which is stored as a begin marker.
        /// </summary>
        private void SetGapEndByDistance(SignedDistanceParameter endDistance)
            {
            int tagId = -1;
            if (BaseLinearEntity2d.IntervalDefinition == null)
                tagId = 1;
            else
                tagId = BaseLinearEntity2d.IntervalDefinition.NextAvailableTagId;
            
            if(m_holeEndMarker != null)
                {
                tagId = m_holeEndMarker.IntervalTag;
                CurrentRule.RemoveBeginReferenceIntervalMarkerDefinitionRuleInterests(m_holeEndMarker.Entity);
                }


            m_holeEndMarker = new IntervalMarkerDefinition(this.BaseLinearEntity2d, endDistance, true, tagId);
            CurrentRule.SetBeginIntervalMarker(m_holeEndMarker);
            }

        /// <summary>
        /// First re-registers both markers with method None. Then it switches them back to ByPoint
        /// with the points swapped and registers them again. It needs a gap made earlier, since
        /// both marker fields are used.
        /// </summary>
        public void ReverseGapFromEndToStartPoint()
            {
            m_holeStartMarker.Method = IntervalMarkerDefinition.ExtendOrTrimMethod.None;
            m_holeEndMarker.Method = IntervalMarkerDefinition.ExtendOrTrimMethod.None;
            CurrentRule.SetBeginIntervalMarker(m_holeEndMarker, false);
            CurrentRule.SetEndIntervalMarker(m_holeStartMarker);

            m_holeStartMarker.Method = IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
            m_holeEndMarker.Method = IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
            m_holeStartMarker.Entity = m_holeEndPoint;
            m_holeEndMarker.Entity = m_holeStartPoint;
            CurrentRule.SetBeginIntervalMarker(m_holeEndMarker, false);
            CurrentRule.SetEndIntervalMarker(m_holeStartMarker);
            }

        /// <summary>
        /// Uses the same two-pass sequence as ReverseGapFromEndToStartPoint, but puts each point
        /// back on its own marker.
        /// </summary>
        public void RestoreGapFromStartToEndPoint()
            {
            m_holeStartMarker.Method = IntervalMarkerDefinition.ExtendOrTrimMethod.None;
            m_holeEndMarker.Method = IntervalMarkerDefinition.ExtendOrTrimMethod.None;
            CurrentRule.SetBeginIntervalMarker(m_holeEndMarker, false);
            CurrentRule.SetEndIntervalMarker(m_holeStartMarker);
            m_holeStartMarker.Method = IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
            m_holeEndMarker.Method = IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
            m_holeStartMarker.Entity = m_holeStartPoint;
            m_holeEndMarker.Entity = m_holeEndPoint;

            CurrentRule.SetBeginIntervalMarker(m_holeEndMarker, false);
            CurrentRule.SetEndIntervalMarker(m_holeStartMarker);
            }

        /// <summary>
        /// Only gap points that are not constrained are rewritten as distances along the base
        /// element. When the start lies past the end, the two distances are swapped. Example: start
        /// 30 and end 20 make the gap start 20 and the gap end 30. If neither point needs an
        /// update, nothing changes.
        /// </summary>
        public void ValidateGap()
            {
            double endDistance = 0;
            double startDistance = 0.0;


            bool needToUpdateSetStart = HoleStartPoint != null 
                && !HoleStartPoint.IsConstrained;
            bool needToUpdateSetEnd = HoleEndPoint != null 
                && !HoleEndPoint.IsConstrained;


            if (!needToUpdateSetStart && !needToUpdateSetEnd)
                return;

            
            if (HoleEndPoint != null)
                endDistance = DistanceAlongBaseElement(HoleEndPoint.Coordinates);

            if (HoleStartPoint != null)
                startDistance = DistanceAlongBaseElement(HoleStartPoint.Coordinates);


            if (startDistance <= endDistance)
                {
                if (needToUpdateSetStart)
                    SetGapStartByDistance(new SignedDistanceParameter(startDistance));

                if (needToUpdateSetEnd)
                    SetGapEndByDistance(new SignedDistanceParameter(endDistance));
                }
            else
                {
                if (needToUpdateSetStart)
                    SetGapStartByDistance(new SignedDistanceParameter(endDistance));

                if (needToUpdateSetEnd)
                    SetGapEndByDistance(new SignedDistanceParameter(startDistance));
                }  

            // Called only when the gap end was not reset by distance.
            if (!needToUpdateSetEnd)
                CurrentRule.AffectGeometry(true);
            }
        #endregion

        public double StartPosition
            {
            get { return m_startPosition; }
            }

        public double EndPosition
            {
            get { return m_endPosition; }
            }

        /// <summary>
        /// Returns false when there is no rule. Otherwise it passes the rule's ElementToTrim to the
        /// tracker and returns true.
        /// </summary>
        public bool PersistChanges(IObjectTracker objectTracker)
            {
            if (m_currentRule == null)
                return false;

            objectTracker.PersistChanges(m_currentRule.ElementToTrim);
            return true;
            }


        /// <summary>
        /// Returns the first begin marker definition with the given tag, or null if none has it.
        /// </summary>
        private IntervalMarkerDefinition GetBeginIntervalMarkerDefinition(int intervalTag)
            {
            foreach (IntervalMarkerDefinition marker in CurrentRule.BeginIntervalMarkerDefinition)
                {
                if (marker.IntervalTag == intervalTag)
                    return marker;
                }
            return null;
            }

        /// <summary>
        /// Returns the first end marker definition with the given tag, or null if none has it.
        /// </summary>
        private IntervalMarkerDefinition GetEndIntervalMarkerDefinition(int intervalTag)
            {
            foreach (IntervalMarkerDefinition marker in CurrentRule.EndIntervalMarkerDefinition)
                {
                if (marker.IntervalTag == intervalTag)
                    return marker;
                }
            return null;
            }

        /// <summary>
        /// Returns a point only when there is an interval and its start method is ByPoint.
        /// Otherwise it returns null.
        /// </summary>
        private PointEntity2d GetStartPointEntity2d()
            {
            if (IntervalLinearEntity2d != null)
                {
                if (CurrentRule.GetStartExtendOrTrimMethodForLinearEntity(IntervalLinearEntity2d) == IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint)
                    return CurrentRule.GetStartPointEntity2dForInterval(IntervalLinearEntity2d);
                else
                    return null;
                }
            else
                return null;
            }

        /// <summary>
        /// Returns a point only when there is an interval and its end method is ByPoint. Otherwise
        /// it returns null.
        /// </summary>
        private PointEntity2d GetEndPointEntity2d()
            {
            if (IntervalLinearEntity2d != null)
                {
                if (CurrentRule.GetEndExtendOrTrimMethodForInterval(IntervalLinearEntity2d) == IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint)
                    return CurrentRule.GetEndPointEntity2dForInterval(IntervalLinearEntity2d);
                else
                    return null;
                }
            else
                return null;
            }

        /// <summary>
        /// Refreshes the controlling points, then the tags and positions from the rule. With no
        /// interval, the positions span the whole base from 0 to its length and the tags keep their
        /// previous values. The cached distance entries are not touched here.
        /// </summary>
        private void SetEntries()
            {
            m_startPoint = this.GetStartPointEntity2d();
            m_endPoint = this.GetEndPointEntity2d();

            if (IntervalLinearEntity2d != null)
                {
                if (this.IntervalLinearEntity2d != null)
                    {
                    m_startMarkerTag = CurrentRule.GetStartIntervalMarkerTag(IntervalLinearEntity2d);
                    m_endMarkerTag = CurrentRule.GetEndIntervalMarkerTag(IntervalLinearEntity2d);
                    m_startPosition = CurrentRule.GetStartPositionForInterval(IntervalLinearEntity2d);
                    m_endPosition = CurrentRule.GetEndPositionForInterval(IntervalLinearEntity2d);
                    }
                }
            else
                {
                m_startPosition = 0;
                m_endPosition = BaseLinearEntity2d.BaseGeometry.Length;
                }

            }


        /// <summary>
        /// Has nothing to release.
        /// </summary>
        protected override void Close()
            {
            }

        /// <summary>
        /// The controlled domain object is the rule itself.
        /// </summary>
        public override object DomainObject
            {
            get 
                {
                return m_currentRule;
                }
            }
        }
    }
