using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;

using Bentley.Logging;
using Bentley.Exceptions;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.GraphicalFiltersModel;

using Bentley.GeometryNET;
using Bentley.ECSystem.Logging;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Abstract entity representing a Linear Entity 
    /// </summary>
    [Serializable]
    public abstract class LinearEntity2d : LinearEntity, IReversibleEntity
    {
        //============================================================
        // This is the load balancer segment. 
        // We are using a "||" seperator to seperate two tags.
        private const string c_seperator = "||";

        /// <summary>
        /// Tags of the On and Off markers in the base's IntervalDefinition that bound this
        /// interval. They are negative for free ends and TagShift or more for synthetic markers.
        /// </summary>
        private int m_tagOn;
        private int m_tagOff;

        /// <summary>
        /// Negative tags mark a free end: -1 at the base start, -2 at the base end. The pool
        /// matching steps treat any negative tag as a free end.
        /// </summary>
        internal const int UndefinedMarkerTagOn = -1;
        internal const int UndefinedMarkerTagOff = -2;

        /// <summary>
        /// Offset added to a real tag to name the synthetic marker built next to it. For example,
        /// Off tag 3 gives On tag 1000003, UndefinedMarkerTagOn gives 999999 and
        /// UndefinedMarkerTagOff gives 999998.
        /// </summary>
        private const int TagShift = 1000000;
        
        #region Touch
        private int m_touchCount = 0;
        private int m_touchForPersistenceOnlyCount = 0;
        #endregion Touch

        //============================================================
        private ILogger m_logger = null;

        [DoNotCopy]
        private bool m_reverseStatus = false;

        /// <summary>
        /// Being internal and abstract, this member cannot be implemented outside this assembly, so
        /// only types inside it can derive from LinearEntity2d.
        /// </summary>
        internal abstract void DoNotInheritFromLinearEntity2dInAnOutsideAssembly();

        /// <summary>
        /// Creates a shallow copy of the entity.
        /// </summary>
        public abstract LinearEntity2d ShallowCopy();

        protected LinearEntity2d(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }

        #region Properties

        private IObjectHolder m_intervalDefinitionHolder = new ObjectHolder();
        internal IObjectHolder IntervalDefinitionHolder
        {
            get { return m_intervalDefinitionHolder; }
            set { m_intervalDefinitionHolder = value; }
        }

        private IObjectHolder m_intervalDefinitionRuleHolder = new ObjectHolder();
        internal IObjectHolder IntervalDefinitionRuleHolder
        {
            get { return m_intervalDefinitionRuleHolder; }
            set { m_intervalDefinitionRuleHolder = value; }
        }

        private IObjectHolder m_baseLinearEntity2dHolder = new ObjectHolder();
        internal IObjectHolder BaselinearEntity2dHolder
        {
            get { return m_baseLinearEntity2dHolder; }
            set { m_baseLinearEntity2dHolder = value; }
        }

        private IObjectHolder m_pooledBaseLinearEntity2dHolder = new ObjectHolder();
        internal IObjectHolder PooledBaselinearEntity2dHolder
        {
            get { return m_pooledBaseLinearEntity2dHolder; }
            set { m_pooledBaseLinearEntity2dHolder = value; }
        }

        /// <summary>
        /// Active intervals, in marker order.
        /// </summary>
        private IList m_linearEntity2dIntervals = new ArrayList();
        internal IList LinearEntity2dIntervalsList
        {
            get { return m_linearEntity2dIntervals; }
            set { m_linearEntity2dIntervals = value; }
        }

        /// <summary>
        /// Interval entities kept for reuse. ProcessIntervals moves active ones here and reclaims
        /// them by tag, so the same objects survive a recomputation when their tags still match.
        /// </summary>
        private IList m_linearEntity2dIntervalsPool = new ArrayList();
        internal IList LinearEntity2dIntervalsPoolList
        {
            get { return m_linearEntity2dIntervalsPool; }
            set { m_linearEntity2dIntervalsPool = value; }
        }
        #endregion Properties

        /// <summary>
        /// LinearEntity2d constructor
        /// </summary>
        protected LinearEntity2d(LinearElement linearElement)
            :this(linearElement,true)
        {
        }

        /// <summary>
        /// LinearEntity2d constructor
        /// </summary>
        protected LinearEntity2d(LinearElement linearElement, bool assignChordDefinedFlag)
            :base(true)
        {

            // Without the flag step, the element is only cloned.
            if (!assignChordDefinedFlag)
            {
                LinearElementProxy = new LightLinearElementHolder(linearElement.Clone());
                return;
            }

            LinearElement geomToAssign = AssignChordDefinedFlagToGeometry(linearElement);
            
            //
            // Assign a cloned geometry this prevent further modifications to the original geometry
            // to affect us.
            //
            LinearElementProxy = new LightLinearElementHolder(geomToAssign.Clone());
        }

        /// <summary>
        /// Utility function. Makes sure a lin entity is registered to the underlying complex list if the base itself si part of a complex
        /// </summary>
        internal void InsertInComplex()
        {
            // The entity itself becomes construction geometry first; then the base intervals it
            // covers are flagged.
            GeometryClass = GeometryClass.Construction;

            LinearEntity2d baseEntity = BaseLinearEntity2d;

            if (baseEntity != null)
            {
                // This entity is there to support SCL creation. SCL as it inherits the base element geometry. This is to make sure it is really part of a complex.
                baseEntity.MakePartOfComplex(this);
            }
        }

        /// <summary>
        /// Read from the base's markers, so this is only valid on an interval entity. Without a
        /// begin marker it is 0.
        /// </summary>
        private double StartPosition
        {
            get
            {
                IntervalMarker beginMarker = BaseLinearEntity2d.IntervalDefinition.GetBeginIntervalMarkerByTag(TagOn);
                if (beginMarker != null)
                {
                    return beginMarker.Position;
                }
                return 0;
            }
        }

        /// <summary>
        /// Without an end marker, falls back to this entity's parameter span, or 0 without
        /// geometry.
        /// </summary>
        private double EndPosition
        {
            get
            {
                IntervalMarker endMarker = BaseLinearEntity2d.IntervalDefinition.GetEndIntervalMarkerByTag(TagOff);
                if (endMarker != null)
                {
                    return endMarker.Position;
                }
                if (BaseGeometry != null)
                {
                    return BaseGeometry.ParameterDifference;
                }
                return 0;
            }
        }

        /// <summary>
        /// Marks as construction every active interval of this base whose range lies inside
        /// interval's range. Example: interval 20..60 flags sub-intervals 20..40 and 40..60, but
        /// not 50..70.
        /// </summary>
        private void MakePartOfComplex(LinearEntity2d interval)
        {
            interval.State = State.Valid;

            double start = interval.StartPosition;
            double end = interval.EndPosition;

            foreach (LinearEntity2d subInterval in Intervals)
            {
                double begin = subInterval.StartPosition;
                double finish = subInterval.EndPosition;

                if (begin >= start && finish <= end)
                {
                    subInterval.GeometryClass = GeometryClass.Construction;
                }
            }
        }

        /// <summary>
        /// Appends to both lists and never clears them. Under a complex rule, every component goes
        /// in, plus the sole interval of any component that has exactly one. Otherwise this entity
        /// itself goes in. The bases of whatever was added become candidates.
        /// </summary>
        protected void GetComplexComponentEntities(IList<LinearEntity2d> deleteList, IList<LinearEntity2d> baseCandidates)
        {
            ComplexLinElemToLinearEntity2dRule rule = GeometricRule as ComplexLinElemToLinearEntity2dRule;
            if (rule != null)
            {
                foreach (LinearEntity2d subEntity in rule.LinearEntity2dInPlanList)
                {
                    deleteList.Add(subEntity);

                    if (subEntity.IntervalsCount == 1)
                    {
                        deleteList.Add(subEntity.GetIntervalAt(0));
                    }

                    if (subEntity.BaseLinearEntity2d != null)
                    {
                        baseCandidates.Add(subEntity.BaseLinearEntity2d);
                    }
                }
            }
            else
            {
                ComplexProfileToProfilesRule proRule = GeometricRule as ComplexProfileToProfilesRule;
                if (proRule != null)
                {
                    foreach (ProfileEntity subEntity in proRule.ProfileEntityList)
                    {
                        deleteList.Add(subEntity);

                        if (subEntity.IntervalsCount == 1)
                        {
                            deleteList.Add(subEntity.GetIntervalAt(0));
                        }

                        if (subEntity.BaseLinearEntity2d != null)
                        {
                            baseCandidates.Add(subEntity.BaseLinearEntity2d);
                        }
                    }
                }
                else
                {
                    deleteList.Add(this);
                    if (BaseLinearEntity2d != null)
                    {
                        baseCandidates.Add(BaseLinearEntity2d);
                    }
                }
            }
        }

        private void GetBaseComplexComponentEntities(IList<LinearEntity2d> deleteList)
        {
            IList<LinearEntity2d> candidates = new List<LinearEntity2d>();

            GetComplexComponentEntities(deleteList, candidates);

            // candidates grows while this loop runs, and Count is re-read on each pass, so bases
            // of bases are visited too, up to the root.
            for (int i = 0; i < candidates.Count; i++)
            {
                LinearEntity2d entity = candidates[i];

                entity.GetComplexComponentEntities(deleteList, candidates);
                deleteList.Add(entity);
            }
        }

        /// <summary>
        /// This method retrieve all the entities related to this linear entity that should be also deleted. The decision to 
        /// return a given models or not depends of a number of criteria. It is easier to explain the criteria by stating
        /// what will not be deleted if they are involved in a given relationship:
        ///  (1) If the entity is the base of the current one, it will not be returned and therefore not deleted to. 
        ///  (2) If the relationship is between a given entity and an element property , it will not be returned and therefore not deleted to. 
        /// If a certain model is not returned here, an error will occur at delete time.
        /// </summary>
        /// <returns>An enumeration of entities that should also be deleted if we try to delete the current one.</returns>
        public override IEnumerable<Entity> GetAllItemsForDeletion()
        {
            var bases = new List<LinearEntity2d>();

            GetBaseComplexComponentEntities(bases);

            foreach (Entity baseClass in bases)
            {
                yield return baseClass;
            }
        }

        /// <summary>
        /// This method retrieve all the entities related to this linear entity that are deleted.
        /// </summary>
        /// <returns>An enumeration of linearEntity2d that are also deleted </returns>
        public override IEnumerable<Entity> GetEntitiesThatWillBeDeletedWithMe()
        {
            var toDelete = new List<LinearEntity2d>();

            GetBaseComplexComponentEntities(toDelete);
            
            // Nothing is reported when the list holds only this entity. Each other entry is
            // followed by what would be deleted with it, recursively.
            if (toDelete.Count > 1)
            {
                foreach (Entity subEntity in toDelete)
                {
                    if (subEntity != this)
                    {
                        yield return subEntity;

                        foreach (Entity item in subEntity.GetEntitiesThatWillBeDeletedWithMe())
                        {
                            yield return item;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Yields only referencing interests that are ComplexRuleEntry objects holding an
        /// IComplexRule.
        /// </summary>
        internal IEnumerable<IComplexRule> GetComplexRuleReferences()
        {
            foreach (RuleInterest interest in GetReferencingRuleInterest())
            {
                ComplexRuleEntry entry = interest as ComplexRuleEntry;

                if (entry == null)
                    continue;

                IComplexRule rule = entry.Rule as IComplexRule;

                if (rule == null)
                    continue;

                yield return rule;
            }
        }

        internal bool HasComplexRuleReferences
        {
            get
            {
                IEnumerable<IComplexRule> rules = GetComplexRuleReferences();

                // Only the first reference is examined; the lazy iterator stops there.
                return rules != null && rules.GetEnumerator().MoveNext();
            }
        }

        /// <summary>
        /// Method Touch Declared In EntityWithPersistableFeatures
        /// Touches the entity to ensure that it is persisted with all its dependencies.
        /// </summary>
        public void Touch()
        {
            m_touchCount++;
        }

        /// <summary>
        /// Method Touch Declared In EntityWithPersistableFeatures
        /// Touches the entity to ensure that it is persisted with all its dependencies.
        /// </summary>
        internal void TouchForPersistenceOnly()
        {
            m_touchForPersistenceOnlyCount++;
        }

        /// <summary>
        /// Method Touch Declared In EntityWithPersistableFeatures
        /// Touches the entity to ensure that it is persisted with all its dependencies. But does not create a new
        /// undo/redo operator.
        /// </summary>
        public void TouchForPresentationOnly()
        {
            TouchForPersistenceOnly();
        }

        /// <summary>
        /// Gets the touch count which is the number of times Touch was called on this entity.
        /// </summary>
        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }

        /// <summary>
        /// Gets the Touch for persiste count which is the number of times touchForPersistence was called on this entity.
        /// </summary>
        internal int TouchForPersistenceOnlyCount
        {
            get { return m_touchForPersistenceOnlyCount; }
            set { m_touchForPersistenceOnlyCount = value; }
        }

        /// <summary>
        /// Method Transform Declared In LinearEntity2d
        /// Apply the transformation defined by DTransform3d to the linear entity.
        /// </summary>
        /// <param name="transform"> The transformation matrix to apply to the linear entity.</param>
        public override void Transform(DTransform3d transform)
        {
            LinearElement linearElt = LinearElementProxy.GetGeometry();

            LinearElementProxy.SetGeometry(linearElt.Transform(transform));
        }

        internal LinearElement GetIntervalGeometry(double startPosition, double endPosition, ExtendType startExtendType, ExtendType endExtendType)
        {
            return GetIntervalGeometry(BaseGeometry, startPosition, endPosition, startExtendType, endExtendType);
        }
        /// <summary>
        /// 
        /// This method verifies the validity of the InElement geometry, it makes no sense to have a geometry smaller than a certain length.
        /// We discard such elements here.
        /// </summary>
        private LinearElement CheckTrimmedElement(LinearElement InElement)
        {
            // A null input passes through; only short non-null pieces become null.
            if (InElement != null && InElement.Length < ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE)
            {
                return null;
            }

            return InElement;
        }

        /// <summary>
        /// Cuts or extends a clone of linearElement to [startPosition, endPosition] in its
        /// parameters. Which end changes first matters. Moving the begin shifts the parameter
        /// origin to startPosition, so after a begin change the end is passed as endPosition -
        /// startPosition. When the end is changed first, startPosition stays valid as given.
        /// Results shorter than TRIMMING_LENGTH_TOLERANCE come back null.
        /// </summary>
        private LinearElement GetIntervalGeometry(LinearElement linearElement, double startPosition, double endPosition, ExtendType startExtendType, ExtendType endExtendType)
        {
            LinearElement cloned = linearElement.Clone();

            if (startPosition == linearElement.StartPoint.Parameter && endPosition == linearElement.EndPoint.Parameter)
            {
                // Equal to base geometry.
                return cloned;
            }

            // The interval lies wholly before the base start. Example: with start -30 and end -10,
            // the begin is extended to -30, then the end goes to -10 - (-30) = 20 on the new
            // origin.
            if (endPosition < 0)
            {
                cloned = TrimOrExtendBegin(cloned, startPosition, startExtendType);
                if (cloned != null)
                {
                    cloned = TrimOrExtendEnd(cloned, endPosition - startPosition, endExtendType);
                }
                return CheckTrimmedElement(cloned);
            }

            // Wholly after the base end. The end is moved first, so startPosition still refers to
            // the original parameters.
            if (startPosition > cloned.EndPoint.Parameter)
            {
                cloned = TrimOrExtendEnd(cloned, endPosition, endExtendType);
                if (cloned != null)
                {
                    cloned = TrimOrExtendBegin(cloned, startPosition, startExtendType);
                }
                return CheckTrimmedElement(cloned);
            }

            // Strictly inside the base: a plain partial element, with no extension.
            if (startPosition > linearElement.StartPoint.Parameter && endPosition < cloned.EndPoint.Parameter)
            {

                return CheckTrimmedElement(cloned.GetPartialByParameters(startPosition, endPosition));
            }

            // Ends at or before the base start parameter, so it is handled like the before-start
            // case.
            if (endPosition <= cloned.StartPoint.Parameter)
            {
                cloned = TrimOrExtendBegin(cloned, startPosition, startExtendType);

                if (cloned != null)
                {
                    cloned = CheckTrimmedElement(TrimOrExtendEnd(cloned, endPosition - startPosition, endExtendType));
                }
            }
            else
            {
                // Overlaps an end of the base. The end is changed first, then the begin, each only
                // if it differs from the base.
                if (endPosition != cloned.EndPoint.Parameter)
                {
                    cloned = TrimOrExtendEnd(cloned, endPosition, endExtendType);
                }

                if (startPosition != linearElement.StartPoint.Parameter && cloned != null)
                {
                    cloned = TrimOrExtendBegin(cloned, startPosition, startExtendType);
                }
            }
            return CheckTrimmedElement(cloned);
        }
        
        /// <summary>
        /// The piece starts at the On marker with this tag and ends at the first Off after it in
        /// sorted order, whatever that Off's tag. With no such On, both ends stay at the base ends
        /// and a clone of the whole base comes back. With no Off after it, the piece runs to the
        /// base end.
        /// </summary>
        private LinearElement GetIntervalGeometry(int intervalTag)
        {
            IntervalDefinition interval = IntervalDefinition;
            if (interval == null)
            {
                return null;
            }

            IEnumerable<IntervalMarker> markers = interval.Intervals;

            List<IntervalMarker> l_markers = new List<IntervalMarker>();

            foreach (IntervalMarker intrvMarker in markers)
            {
                l_markers.Add(intrvMarker);
            }

            l_markers.Sort();

            double start = BaseGeometry.StartPoint.Parameter;
            double end = BaseGeometry.EndPoint.Parameter;
            bool startFound = false;
            ExtendType start_et = ExtendType.PreserveGeometry;
            ExtendType end_et = ExtendType.PreserveGeometry;

            foreach (IntervalMarker intrvMarker in l_markers)
            {
                if ((intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On) && (intrvMarker.MarkerTag == intervalTag))
                {
                    start = intrvMarker.Position;
                    startFound = true;
                    start_et = intrvMarker.ExtendType;
                }

                if ((startFound == true) && (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.Off))
                {
                    end = intrvMarker.Position;
                    end_et = intrvMarker.ExtendType;
                    break;
                }
            }

            return GetIntervalGeometry(start, end, start_et, end_et);



        }

        /// <summary>
        /// With startMarker true, returns the On marker carrying the tag; with false, the first Off
        /// after it. Returns null without a definition or a match.
        /// </summary>
        internal IntervalMarker GetIntervalMarkerTag(int intervalTag, bool startMarker)
        {
            IntervalDefinition interval = IntervalDefinition;
            if (interval == null)
            {
                return null;
            }

            IEnumerable<IntervalMarker> markers = interval.Intervals;

            List<IntervalMarker> l_markers = new List<IntervalMarker>();

            foreach (IntervalMarker intrvMarker in markers)
            {
                l_markers.Add(intrvMarker);
            }

            l_markers.Sort();

            bool startFound = false;

            foreach (IntervalMarker intrvMarker in l_markers)
            {
                if ((intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On) && (intrvMarker.MarkerTag == intervalTag))
                {
                    if (startMarker)
                    {
                        return intrvMarker;
                    }
                    else
                    {
                        startFound = true;
                    }
                }

                if ((startFound == true) && (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.Off))
                {
                    if (startMarker)
                    {
                        break;
                    }
                    else
                    {
                        return intrvMarker;
                    }
                }
            }
            return null;

        }


        /// <summary>
        /// 
        /// This method reads the linear entity intervals and returns a list of nested linear elements corresponding to the parts of the LInear entity that are not covered by the intervals.
        /// 
        /// </summary>
        /// <returns> The list of linear elements not covered by the intervals </returns>
        public virtual IEnumerable<LinearElement> GetIntervalGapGeometry()
        {
            IntervalDefinition intervalDescr = IntervalDefinition;
            if (intervalDescr == null)
            {
                yield break;
            }
            double start = BaseGeometry.StartPoint.Parameter;
            double end = BaseGeometry.EndPoint.Parameter;
            // Walks the sorted markers. An Off starts a gap and sets onFound; an On ends it and
            // sets endNotFound. Before the first On, the gap starts at the base start; after the
            // last Off, it runs to the base end. Example: base 0..100 with On 10, Off 20, On 50,
            // Off 60 yields 0..10, 20..50 and 60..100. A gap with equal ends, or with zero length
            // after trimming, is skipped.
            bool onFound = false;
            bool endNotFound = false;

            IEnumerable<IntervalMarker> markers = intervalDescr.Intervals;

            List<IntervalMarker> l_markers = new List<IntervalMarker>();
            foreach (IntervalMarker intrvMarker in markers)
            {
                l_markers.Add(intrvMarker);
            }
            l_markers.Sort();
            
            int markerCount = 1;
            
            foreach (IntervalMarker intrvMarker in l_markers)
            {
                ExtendType extType = ExtendType.PreserveGeometry;
               
                // The interval is defined after the base..so there is a gap starting from the current start position to the interval start position.
                if (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                {
                    
                        if (onFound == false)
                        {
                            start = intrvMarker.Position;
                        }
                        extType = intrvMarker.ExtendType;
                        onFound = true;
                    
                        //If we already entered a new interval and the interval start position is less than the previous interval end(meaning the start is before the end), reset the start found to true
                    //Otherwise we get a negative length
                        if (start > end)
                        {
                            endNotFound = false;
                        }
                    
                }

                // The interval is defined after the base..so there is a gap starting from the current start position to the interval start position.
                else if (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                {
                    
                    end = intrvMarker.Position;
                    endNotFound = true;

                }



                // There is no Off intervals except then, a gap from the here defined start position to the base end.
                if ((endNotFound == false) && (onFound == true) && (markerCount == intervalDescr.IntervalCount))
                {
                    end = BaseGeometry.EndPoint.Parameter;
                    endNotFound = true;
                }
                // The interval is defined after the base..so there is a gap starting from the current start position to the interval start position.
                else if ((onFound == false) && (endNotFound == true) && (markerCount == 1))
                {
                    start = BaseGeometry.StartPoint.Parameter;
                    onFound = true;
                }

                if ((onFound == true) && (endNotFound == true))
                {
                    /////////////////////////////////////////////////////// This is often the case.
                    if (start == BaseGeometry.StartPoint.Parameter && end == BaseGeometry.EndPoint.Parameter)
                    {
                        // A gap spanning the whole base ends the enumeration. Nothing is yielded
                        // for it or for any later marker.
                        break;
                    }
                    /////////////////////////////////////////////////////// This can happen. We set intervals but they have exactly the same start and end position. So we should not try to cut.

                    if (start != end)
                    {
                        LinearElement cloned = BaseGeometry.Clone();

                        // The end is trimmed before the begin, so start still refers to the
                        // original parameters. extType is reset for every marker. It therefore
                        // holds an Off marker's type only when the gap completes on that same
                        // marker; gaps closed by an On use PreserveGeometry.
                        if (end != cloned.EndPoint.Parameter)
                        {
                            cloned = TrimOrExtendEnd(cloned, end, extType);
                        }

                        if (start != BaseGeometry.StartPoint.Parameter && cloned != null)
                        {
                            cloned = TrimOrExtendBegin(cloned, start, extType);
                        }

                        if (cloned != null && cloned.Length > 0)
                        {
                            yield return cloned;
                        }
                    }

                    onFound = false;
                    endNotFound = false;
                }
                markerCount++;

            }
            yield break;



        }

        /// <summary>
        /// 
        /// This method reads the interval description and returns a list of linear elements representing the parts of the linear element that are not 'hidden' by the intervals.
        /// 
        /// </summary>
        /// <returns> The list of linear elements that are in the intervals (visible) </returns>
        public virtual IEnumerable<LinearElement> GetIntervalGeometry()
        {
            if (IntervalMarkers == null)
            {
                // To make sure what we reurn what we store in baseGeom.
                yield return BaseGeometry;
                yield break;
            }

            foreach (IntervalMarker intrvMarker in IntervalMarkers)
            {
                if (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                {
                    LinearElement interval = GetIntervalGeometry(intrvMarker.MarkerTag);

                    if (interval != null)
                    {
                        yield return interval;
                    }
                }
            }
        }

        /// <summary>
        /// Extends linearElement past its ends where On markers lie before 0 or Off markers lie
        /// past ParameterDifference. A marker is skipped when its extend type equals that of the
        /// last one kept on the same side. End extensions leave the start parameter fixed, so Off
        /// positions are used as given.
        /// </summary>
        private LinearElement GetExtendedIntervalBaseGeometry(LinearElement linearElement)
        {
            if (IntervalMarkers != null)
            {
                double SmallestIntervalStartTag = 0.0;
                double LargestIntervalStopTag = linearElement.ParameterDifference;

                List<IntervalMarker> startPointList = new List<IntervalMarker>();
                List<IntervalMarker> endPointList = new List<IntervalMarker>();

                foreach (IntervalMarker intrvMarker in IntervalMarkers)
                {
                    if ((intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On) && (intrvMarker.Position < SmallestIntervalStartTag))
                    {
                        if (startPointList.Count > 0)
                        {
                            if (startPointList[startPointList.Count - 1].ExtendType != intrvMarker.ExtendType)
                            {
                                startPointList.Add(intrvMarker);
                            }
                        }
                        else
                        {
                            startPointList.Add(intrvMarker);
                        }
                    }

                    if ((intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.Off) && (intrvMarker.Position > LargestIntervalStopTag))
                    {
                        if (endPointList.Count > 0)
                        {
                            if (endPointList[endPointList.Count - 1].ExtendType != intrvMarker.ExtendType)
                            {
                                endPointList.Add(intrvMarker);
                            }
                        }
                        else
                        {
                            endPointList.Add(intrvMarker);
                        }
                    }
                }

                if ((startPointList.Count > 0) || (endPointList.Count > 0))
                {
                    foreach (IntervalMarker intrvMarker in endPointList)
                    {
                        linearElement = GetIntervalGeometry(linearElement, 0.0, intrvMarker.Position, ExtendType.PreserveGeometry, intrvMarker.ExtendType);
                    }

                    startPointList.Reverse();

                    // Each begin extension moves the parameter origin, and diffToStart carries
                    // that shift. Example, with -10 processed before -30: the first call starts at
                    // -10 and diffToStart becomes 10; the second call starts at -30 + 10 = -20 on
                    // the new origin.
                    double diffToStart = 0.0;
                    foreach (IntervalMarker intrvMarker in startPointList)
                    {
                        linearElement = GetIntervalGeometry(linearElement, intrvMarker.Position + diffToStart, linearElement.ParameterDifference, intrvMarker.ExtendType, ExtendType.PreserveGeometry);
                        diffToStart -= intrvMarker.Position;
                    }
                }

            }

            return linearElement;
        }

        /// <summary>
        /// Method GetIndexOfInterval Declared In LinearEntity2d
        /// </summary>
        /// <remarks>
        /// Note : it does not support LinearComplexEntity
        /// The return value is always -1 in this case.
        /// </remarks>
        public virtual int GetIndexOfInterval(LinearEntity2d subLinearEntity)
        {
            // Throws ArgumentException for a root entity. The index is the position in the base's
            // active interval list, or -1 when the entity is not there.
            if (subLinearEntity.BaseLinearEntity2d == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentException("The entity is not a SubLinearEntity"));
            }

            int index = -1;

            foreach (LinearEntity2d intv in subLinearEntity.BaseLinearEntity2d.Intervals)
            {
                index++;

                if (intv == subLinearEntity)
                {
                    return index;
                }
            }

            return -1;
        }


        /// <summary>
        /// Positions are compared with exact equality, no tolerance. With reverse, lin2 must end
        /// where lin1 starts.
        /// </summary>
        internal bool AreContiguous(LinearEntity2d lin1, LinearEntity2d lin2, bool reverse)
        {
            if (!reverse)
            {
                double endPos1 = IntervalDefinitionRule.GetEndPositionForInterval(lin1);
                double startPos2 = IntervalDefinitionRule.GetStartPositionForInterval(lin2);

                return endPos1 == startPos2;
            }

            double startPos1 = IntervalDefinitionRule.GetStartPositionForInterval(lin1);
            double endPos2 = IntervalDefinitionRule.GetEndPositionForInterval(lin2);

            return endPos2 == startPos1;
        }

        /// <summary>
        /// Looks only in the pool, and only for this exact orientation. Otherwise it builds a new
        /// entity, cuts its geometry from the markers and pools it. Both tags must have markers in
        /// IntervalDefinition. Pooling the new entity evicts any pooled entity with the same tags
        /// swapped.
        /// </summary>
        internal LinearEntity2d GetIntervalBetweenTags(int tagOn, int tagOff)
        {
            foreach (LinearEntity2d instance in m_linearEntity2dIntervalsPool)
            {
                if (instance.TagOn == tagOn && instance.TagOff == tagOff)
                {
                    return instance;
                }
            }

            // Does not exist in the intervals list neither in the pool. So build it. It is now part of the pool.
            LinearEntity2d newInstance = CreateLinearEntity2d(tagOn, tagOff);

            IntervalMarker imStart = IntervalDefinition.GetBeginIntervalMarkerByTag(tagOn);
            IntervalMarker imEnd = IntervalDefinition.GetEndIntervalMarkerByTag(tagOff);

            // Retrieve the geometry

            LinearElement interval = GetIntervalGeometry(imStart.Position, imEnd.Position, imStart.ExtendType, imEnd.ExtendType);

            newInstance.AssignGeometry(interval);
            AddIntervalInPool(newInstance);

            return newInstance;
        }


        /// <summary>
        /// Same as GetIntervalBetweenTags, but the active list is searched before the pool.
        /// </summary>
        internal LinearEntity2d GetIntervalBetweenTagsInActiveListFirst(int tagOn, int tagOff)
        {
            foreach (LinearEntity2d instance in m_linearEntity2dIntervals)
            {
                if (instance.TagOn == tagOn && instance.TagOff == tagOff)
                {
                    return instance;
                }
            }

            foreach (LinearEntity2d instance in m_linearEntity2dIntervalsPool)
            {
                if (instance.TagOn == tagOn && instance.TagOff == tagOff)
                {
                    return instance;
                }
            }
            
            // Does not exist in the intervals list neither in the pool. So build it. It is now part of the pool.
            LinearEntity2d newInstance = CreateLinearEntity2d(tagOn, tagOff);

            IntervalMarker imStart = IntervalDefinition.GetBeginIntervalMarkerByTag(tagOn);
            IntervalMarker imEnd = IntervalDefinition.GetEndIntervalMarkerByTag(tagOff);

            // Retrieve the geometry

            LinearElement interval = GetIntervalGeometry(imStart.Position, imEnd.Position, imStart.ExtendType, imEnd.ExtendType);

            newInstance.AssignGeometry(interval);
            AddIntervalInPool(newInstance);

            return newInstance;
        }


        /// <summary>
        /// Indicates the number of intervals this entity has.
        /// </summary>
        public int IntervalsCount
        {
            get { return m_linearEntity2dIntervals.Count; }
        }

        /// <summary>
        /// Method GetIntervalAt Declared In LinearEntity
        /// Gets the interval entity at the given index.
        /// </summary>
        /// <param name="index"> The index of the wanted interval entity.</param>
        /// <returns>
        /// The interval entity.
        /// </returns>
        public virtual LinearEntity2d GetIntervalAt(int index)
        {
            return m_linearEntity2dIntervals[index] as LinearEntity2d;
        }

        /// <summary>
        /// Returns -1 without splitting when the point projects onto an extension, or within
        /// tolerance of either end of this geometry. Otherwise the work is done on the root base.
        /// If a marker already sits at the same distance, its tag is returned and nothing is added.
        /// If not, a begin and an end marker are added at the point, sharing the new tag.
        /// </summary>
        internal int Split(PointEntity2d splitPointEntity)
        {
            LinearPoint proj = Geometry.ProjectPointOnPerpendicular(splitPointEntity.Coordinates);

            // project distance = 0 : no split is done.
            // project off base : no split is done.
            if (proj.IsOnExtension || ComparisonHelpers.DistancesNearEqual(proj.DistanceAlong, 0) || ComparisonHelpers.DistancesNearEqual(proj.DistanceAlong, Geometry.Length))
            {
                return (-1);
            }

            LinearEntity2d directBaseLinearEntity = this;
            while (directBaseLinearEntity.BaseLinearEntity2d != null)
            {
                directBaseLinearEntity = directBaseLinearEntity.BaseLinearEntity2d;
            }

            // Get the index of the new interval.
            int newTag = 1;
            // newTag is read before AddIntervalDefinition, so a root without a definition starts
            // at 1.
            if (directBaseLinearEntity.IntervalDefinition != null)
            {
                newTag = directBaseLinearEntity.IntervalDefinition.NextAvailableTagId;
            }

            // Get the interval definition rule. Ready for adding the intervals.
            IntervalDefinitionRule intervalDefinitionRule = (directBaseLinearEntity.IntervalDefinition == null) ?
                directBaseLinearEntity.AddIntervalDefinition() :
                directBaseLinearEntity.IntervalDefinition.Rule;

            // Projected again, this time on the root base's own geometry, so the distance is
            // compared on the same element as the markers. The loop below relies on the definition
            // created just above.
            proj = directBaseLinearEntity.BaseGeometry.ProjectPointOnPerpendicular(splitPointEntity.Coordinates);
            foreach (IntervalMarker imarker in directBaseLinearEntity.IntervalDefinition.Intervals)
            {
                double dToCompare = directBaseLinearEntity.BaseGeometry.GetDistanceFromParameter(imarker.Position);
                if (ComparisonHelpers.DistancesNearEqual(proj.DistanceAlong, dToCompare))
                {
                    // Point already there!!! we extend the current linear element and everything rolls over.

                    return imarker.MarkerTag;
                }
            }

            // Add the intervals to the rule.
            intervalDefinitionRule.SetBeginIntervalMarker(new IntervalMarkerDefinition(directBaseLinearEntity, splitPointEntity, newTag), false);
            intervalDefinitionRule.SetEndIntervalMarker(new IntervalMarkerDefinition(directBaseLinearEntity, splitPointEntity, newTag), true);

            return newTag;
        }

        internal LinearEntity2d GetIntervalWithTagOff(int tag)
        {
            foreach (LinearEntity2d intv in m_linearEntity2dIntervals)
            {
                if (intv.TagOff == tag)
                {
                    return intv;
                }
            }

            foreach (LinearEntity2d intv in m_linearEntity2dIntervalsPool)
            {
                if (intv.TagOff == tag)
                {
                    return intv;
                }
            }

            return null;
        }

        internal LinearEntity2d GetIntervalWithTagOn(int tag)
        {
            foreach (LinearEntity2d intv in m_linearEntity2dIntervals)
            {
                if (intv.TagOn == tag)
                {
                    return intv;
                }
            }

            foreach (LinearEntity2d intv in m_linearEntity2dIntervalsPool)
            {
                if (intv.TagOn == tag)
                {
                    return intv;
                }
            }

            return null;
        }

        /// <summary>
        /// Method RemoveIntervals Declared In LinearEntity2d
        /// Removes the linear entity 2d intervals.
        /// </summary>
        public virtual void RemoveIntervals()
        {
            // Clears the pool and drops the rule reference. m_linearEntity2dIntervals is not
            // touched here.
            if (IntervalDefinitionRule != null)
            {
                IntervalDefinitionRule.RemoveIntervals();
            }

            m_linearEntity2dIntervalsPool.Clear();
            m_intervalDefinitionRuleHolder.ObjectReference = null;
        }



        /// <summary>
        /// Method RemoveInterval Declared In LinearEntity2d
        /// Removes the interval containing the given entity. When one does not delete the referencing object, shapes/drawings ar not contained. 
        /// These members are not set to null.
        /// </summary>
        public virtual void RemoveInterval(LinearEntity2d entity)
        {
            if (IntervalDefinitionRule != null)
            {
                int index = GetIndexOfInterval(entity);

                IntervalDefinitionRule.RemoveInterval(index);
            }

            if (IntervalDefinition == null)
            {
                m_intervalDefinitionRuleHolder.ObjectReference = null;
            }
        }

        /// <summary>
        /// remove an interval from the pool
        /// </summary>
        public void RemoveIntervalFromPool(LinearEntity2d entity)
        {
            RemoveInterval(entity); // remove it from the interval definition

            if (m_linearEntity2dIntervalsPool.Contains(entity))
            {
                m_linearEntity2dIntervalsPool.Remove(entity); // remove it from the pool
            }
            // With no active intervals left, the rule is dropped and the entity returns to normal
            // geometry.
            if (IntervalsCount == 0) // the element does not use any generic interval anymore
            {
                m_intervalDefinitionRuleHolder.ObjectReference = null;
                GeometryClass = GeometryClass.Normal;
            }

        }

        /// <summary>
        /// true if the entity is a pseudo interval for the base entity.
        /// </summary>
        public bool IsFullBaseInterval
        {
            // True only for the sole interval of a base whose first two markers carry -1 and -2.
            // That is the pseudo pair GetFinalListOfIntervals adds when nothing else pairs.
            get
            {
                if (BaseLinearEntity2d == null)
                {
                    return false;
                }

                if (BaseLinearEntity2d.IntervalsCount != 1)
                { 
                    return false;
                }

                IntervalDefinition definition = BaseLinearEntity2d.IntervalDefinition;
                if (definition == null)
                {
                    return false;
                }
                IntervalMarker startMarker = definition.GetIntervalMarker(0);
                IntervalMarker endMarker = definition.GetIntervalMarker(1);

                if (startMarker.MarkerTag != UndefinedMarkerTagOn)
                {
                    return false;
                }

                if (endMarker.MarkerTag != UndefinedMarkerTagOff)
                {
                    return false;
                }

                // this case is VERY similar to the one where the nterval just doesn't exist. Soemthign to leverage insode the transaction.
                return true;
            }
        }

        /// <summary>
        /// returns the real intervals (not pseudo "full base" interval) inside the scope of the entity.
        /// </summary>
        public IEnumerable<LinearEntity2d> GetRealIntervals()
        {
            LinearEntity2d baseEntity = this.BaseLinearEntity2d;
            if (baseEntity == null)
            {
                yield break;
            }

            // A pooled entity stands for a stretch of the base, and the active intervals whose
            // markers lie within its markers are returned. An active entity returns itself; a root
            // returns nothing.
            if (baseEntity.m_linearEntity2dIntervalsPool.Contains(this))
            {
                IntervalDefinition def = this.BaseLinearEntity2d.IntervalDefinition;
                if (def == null)
                {
                    yield break;
                }

                IntervalMarker beginMarker = def.GetIntervalMarkerByTag(this.TagOn);
                IntervalMarker endMarker = def.GetIntervalMarkerByTag(this.TagOff);

                if (beginMarker != null && endMarker != null)
                {
                    foreach (LinearEntity2d intv in this.BaseLinearEntity2d.Intervals)
                    {
                        IntervalMarker begin = def.GetIntervalMarkerByTag(intv.TagOn);
                        IntervalMarker end = def.GetIntervalMarkerByTag(intv.TagOff);

                        if (begin != null && end != null)
                        {
                            if (begin.Position >= beginMarker.Position &&
                                end.Position <= endMarker.Position)
                            {
                                yield return intv;
                            }
                        }
                    }
                }
            }
            else
            {
                yield return this;
            }
        }

        internal int IntervalPoolCount
        {
            get
            { 
                return m_linearEntity2dIntervalsPool.Count; 
            }
        }

        internal void RemoveIntervalFromPoolAt(int index)
        {
            m_linearEntity2dIntervalsPool.RemoveAt(index);
        }

        internal LinearEntity2d GetIntervalFromPoolAt(int index)
        {
            return m_linearEntity2dIntervalsPool[index] as LinearEntity2d;
        }

        internal void AddIntervalInPool(LinearEntity2d entity)
        {
            // Keeps at most one pooled entity per pair of tags, in either order; the older one is
            // evicted. The loop breaks right after Remove because the enumerator cannot continue
            // once the list has changed.
            if (!m_linearEntity2dIntervalsPool.Contains(entity))
            {
                // if there is an instance in the pool  that has the same extremities but is reversed, we remove it,.
                foreach (LinearEntity2d inPool in m_linearEntity2dIntervalsPool)
                {
                    if (inPool.TagOn == entity.TagOn && inPool.TagOff == entity.TagOff ||
                        inPool.TagOff == entity.TagOn && inPool.TagOn == entity.TagOff)
                    {
                        m_linearEntity2dIntervalsPool.Remove(inPool);
                        break;
                    }
                }
                m_linearEntity2dIntervalsPool.Add(entity);
            }
        }

        internal void SetRequiresCivilHandler(bool value)
        {
            base.RequiresCivilHandler = value;

            // A sync id is assigned only when none exists yet.
            if (SyncId.IsNullOrEmpty(SyncId))
            {
                base.SetSyncId(SyncId.NewSyncId());
            }
        }

        /// <summary>
        /// Gets the linear element (geometry) of the entity
        /// </summary>        
        public virtual LinearElement Geometry
        {
            // Nothing is cached: every read rebuilds the geometry from the markers.
            get
            {
                return EvaluateGeometry();
            }
        }

        /// <summary>
        /// Same as geometry, except that it does not return nested sub-geometry. This is for old code still looking for primaryEntity when processing binary elements.
        /// </summary>
        private LinearElement FlatGeometry
        {
            get
            {
                if (Geometry is ProfileElement)
                    return Helpers.CreateUnnestedProfileElement(Geometry as ProfileElement);
                
                return Helpers.CreateUnnestedLinearElement(Geometry);
            }
        }

        /// <summary>
        /// Gets the base linear element (geometry) of the entity
        /// </summary>        
        public virtual LinearElement BaseGeometry
        {
            get 
            {
                return LinearElementProxy.GetGeometry();
            }
        }
        
        /// <summary>
        /// Gets the base linear element (geometry) which have been extended above intervals
        /// </summary>        
        public virtual LinearElement BaseIntervalExtendedGeometry
        {
            get
            {
                return GetExtendedIntervalBaseGeometry(BaseGeometry);
            }
        }
                
        /// <summary>
        /// Distance along the root base at which this entity's geometry starts. On a root it is
        /// non-zero only when the first start marker lies before the base start. On an interval,
        /// the distance of its On marker on the base is added to the base's own adjustment, so
        /// nested intervals sum along the chain.
        /// </summary>
        private double GetIntervalGeometryStartAdjustment()
        {
            double adjustment = 0;
            if (BaseLinearEntity2d == null)
            {
                if (IntervalsCount > 0)
                {
                    IntervalMarker start = IntervalDefinition.GetStartIntervalMarkerByIndex(0);
                    if (start != null && start.Position < 0)
                    {
                        adjustment = BaseGeometry.GetDistanceFromParameter(start.Position);
                    }
                }
            }
            else
            {
                adjustment = BaseLinearEntity2d.GetIntervalGeometryStartAdjustment();
                IntervalMarker start = BaseLinearEntity2d.IntervalDefinition.GetBeginIntervalMarkerByTag(m_tagOn);
                if (start != null)
                {
                    adjustment += BaseLinearEntity2d.BaseGeometry.GetDistanceFromParameter(start.Position);
                }
            }
            
            return adjustment;
        }

        /// <summary>
        /// Returns the distance along the base entity "corresponding" to a distance along this entity
        /// example:
        ///     this entity is an interval from 50 to 100 on the base entity and the inDistance is 4
        ///     the result will be 54;
        /// </summary>
        public virtual double AdjustDistanceAlongThisToDistanceAlongBase(double inDistance)
        {
            return inDistance + GetIntervalGeometryStartAdjustment();
        }

        /// <summary>
        /// Inverse of AdjustDistanceAlongThisToDistanceAlongBase: in the 50-to-100 example, 54
        /// gives 4.
        /// </summary>
        public virtual double AdjustDistanceAlongBaseToDistanceAlongExtended(double inDistance)
        {
            return inDistance - GetIntervalGeometryStartAdjustment();
        }
        /// <summary>
        /// Maps a parameter on this geometry to a distance along the base, using the first position
        /// match at or past inPosition. Complex sides are unnested. A simple base is wrapped in a
        /// one-element complex when this side is complex, so GetPositionMatches compares elements
        /// of the same kind. With no match, both positions stay 0.
        /// </summary>
        public virtual double AdjustPositionThisToDistanceAlongBase(double inPosition)
        {
            if (Geometry != BaseGeometry)
            {
                LinearElement from = Geometry;
                if (from is LinearComplex) // Complex geometry must be unnested to retrieve all the positions.
                {
                    from = Helpers.CreateUnnestedLinearElement(from);
                }

                double basePosition = 0.0;
                double thisPosition = 0.0;

                LinearElement target = BaseGeometry;
                if (target is LinearComplex)
                {
                    target = Helpers.CreateUnnestedLinearElement(target);
                }
                
                if ((from is LinearComplex) && (!(target is LinearComplex)))
                {
                    target = new LinearComplex(new LinearElement[] { target });
                }

                foreach (DoubleValuePair dv in target.GetPositionMatches(from))
                {
                    if (dv.Value2 >= inPosition)
                    {
                        basePosition = dv.Value1;
                        thisPosition = dv.Value2;
                        break;
                    }
                }

                if (basePosition == inPosition)
                {
                    return BaseGeometry.GetDistanceFromParameter(basePosition);
                }
                else if (basePosition != thisPosition)
                {
                    double dAlong = Geometry.GetDistanceFromParameter(inPosition);
                    double diff = BaseGeometry.GetDistanceFromParameter(basePosition) - from.GetDistanceFromParameter(thisPosition);
                    return dAlong + diff;
                }
            }

            return BaseGeometry.GetDistanceFromParameter(inPosition);
        }
        
        internal override IncrementalLinearClipper GetLinearClipper
        {
            get { return null; }
        }

        internal override LinearEntity Clone()
        {
            return null;
        }

        #region NonPublic Interface

        /// <summary>
        /// Accesses base entity, the one inserted in the element if the entity is defined on an interval.
        /// Interval entities are basically structEntities created by the load balancer.
        /// </summary>
        public virtual LinearEntity2d BaseLinearEntity2d
        {
            get
            {
                // The holder reference takes precedence; the pooled holder is read only when it is
                // not defined.
                if (BaselinearEntity2dHolder.IsReferenceDefined == true)
                {
                    return BaselinearEntity2dHolder.ObjectReference as LinearEntity2d;
                }
                else
                {
                    // This linear entity can be the result of a featurized operation
                    // in this case it is not in a object holder, but in a simple reference.
                    return PooledBaselinearEntity2dHolder.ObjectReference as LinearEntity2d;
                }
            }
        }

        /// <summary>
        /// Gets an IEnumerable&lt;LinearEntity2d&gt; to the enumerate over the intervals in this LinearEntity2d.
        /// </summary>
        public virtual IEnumerable<LinearEntity2d> Intervals
        {
            get
            {
                foreach (LinearEntity2d entity in m_linearEntity2dIntervals)
                {
                    yield return entity;
                }
                yield break;
            }
        }

        protected IEnumerable<LinearEntity2d> IntervalsInPool
        {
            get
            {
                foreach (LinearEntity2d entity in m_linearEntity2dIntervalsPool)
                {
                    yield return entity;
                }
                yield break;
            }
        }

        internal int TagOn
        {
            get { return m_tagOn; }
            set { m_tagOn = value; }
        }

        internal int TagOff
        {
            get { return m_tagOff; }
            set { m_tagOff = value; }
        }

        /// <summary>
        /// Method AssignGeometry Declared In LinearEntity2d
        /// Assign the given linear element as a new Geometry for the linear entity.
        /// </summary>
        public virtual void AssignGeometry(LinearElement geometry)
        {
            // Cloned, so later changes by the caller cannot reach this entity.
            AssignGeometryNoClone(geometry.Clone());
        }

        /// <summary>
        /// Takes geometry without cloning. The previous geometry decides the chord flag.
        /// </summary>
        internal void AssignGeometryNoClone(LinearElement geometry)
        {
            LinearElement geomToAssign = AssignChordDefinedFlagToGeometry(LinearElementProxy.GetGeometry(), geometry);
            LinearElementProxy.SetGeometry(geomToAssign != null? geomToAssign : geometry);
        }

        internal static LinearElement AssignChordDefinedFlagToGeometry(LinearElement geometry)
        {
            return AssignChordDefinedFlagToGeometry(null, geometry) ?? geometry;
        }

        /// <summary>
        /// Returns null, meaning "use geometry as given", when geometry has no arc or its first arc
        /// already has the flag set. Otherwise the flag comes from the first arc of prevGeometry,
        /// or from Helpers.IsChordDefinedCurveSetting when there is no previous arc, and is applied
        /// to every arc. Only the first arc of geometry is examined, since the loop always returns
        /// on it.
        /// </summary>
        private static LinearElement AssignChordDefinedFlagToGeometry(LinearElement prevGeometry, LinearElement geometry)
        {
            foreach (CircularArc arc in GetCurve(geometry))
            {
                if (arc.IsChordDefinedAlreadySet)
                {
                    return null;
                }

                bool isChordDefined = Helpers.IsChordDefinedCurveSetting;
                if (prevGeometry != null)
                {
                    foreach (CircularArc prevArc in GetCurve(prevGeometry))
                    {
                        isChordDefined = prevArc.IsChordDefined;
                        
                        //
                        // regardless if we have really more than one now - force first
                        //
                        break;   
                    }
                    
                }
                
                return SetChordDefinedFlagToGeometry(geometry, isChordDefined);
            }

            return null;
        }

        /// <summary>
        /// A bare arc is changed in place and returned. A complex is rebuilt from its converted
        /// sub-elements, a closed one as ClosedLinearComplex. Other elements come back unchanged.
        /// </summary>
        private static LinearElement SetChordDefinedFlagToGeometry(LinearElement inEl, bool isChordDefined)
        {
            LinearElement linearElement = inEl;

            CircularArc arc = linearElement as CircularArc;
            if (arc != null)
            {
                arc.IsChordDefined = isChordDefined;
                return arc;
            }

            LinearComplex linearComplex = linearElement as LinearComplex;
            if (linearComplex != null)
            {
                List<LinearElement> sublinearElements = new List<LinearElement>();
                foreach (LinearElement subElement in linearComplex.GetSubLinearElements())
                {
                    sublinearElements.Add(SetChordDefinedFlagToGeometry(subElement, isChordDefined));
                }

                // Rebuild the complex
                if (linearComplex is ClosedLinearComplex)
                {
                    return new ClosedLinearComplex(sublinearElements.ToArray());
                }

                return new LinearComplex(sublinearElements.ToArray());
            }

            return inEl;
        }

        /// <summary>
        /// Yields the element itself when it is an arc, or the arcs among a complex's nested
        /// leaves. Yields nothing for other types.
        /// </summary>
        private static IEnumerable<CircularArc> GetCurve(LinearElement inEl)
        {
            LinearElement linearElement = inEl; 

            CircularArc arc = linearElement as CircularArc;
            if (arc != null)
            {
                yield return arc;
                yield break;
            }

            LinearComplex linearComplex = linearElement as LinearComplex;
            if (linearComplex != null)
            {
                foreach (LinearElement subElement in linearComplex.GetNestedSubLinearElements())
                {
                    CircularArc subArc = subElement as CircularArc;
                    if (subArc != null)
                    {
                        yield return subArc;
                    }
                }
            }
        }

        /// <summary>
        /// Method SetIntervals Declared In LinearEntity2d
        /// Replaces the markers of the interval definition by the given ones; without markers the interval definition is removed.
        /// </summary>
        internal void SetIntervals(IEnumerable<IntervalMarker> intervals)
        {
            // No intervals => no more IntervalDefinition
            if (!intervals.GetEnumerator().MoveNext())
            {
                // An empty sequence removes the definition. The sequence is enumerated twice, so
                // it must support re-enumeration.
                IntervalDefinition = null;
                return;
            }

            if (IntervalDefinition == null)
            {
                IntervalDefinition = new IntervalDefinition();
            }
            else
            {
                // An existing definition is emptied and refilled, so the same object is kept.
                IntervalDefinition.CleanupIntervals();
            }

            foreach (IntervalMarker intrvMarker in intervals)
            {
                IntervalDefinition.AddInterval(intrvMarker);
            }

        }

        /// <summary>
        /// Takes all the intervals and the corresponding interest from another entity
        /// </summary>
        internal void TakeIntervals(LinearEntity2d fromEntity, IEnumerable<IntervalMarkerDefinitionRuleInterest> interests)
        {
            // Old tags map to fresh ids from this entity's rule. The same old tag always gets the
            // same new id, so an On and an Off pair keep matching. The interests are changed in
            // place, and the definition is created at the first interest.
            Dictionary<int, int> newTagMap = new Dictionary<int, int>();
            
            foreach (IntervalMarkerDefinitionRuleInterest interest in interests)
            {
                if (IntervalDefinition == null)
                {
                    AddIntervalDefinition();
                }

                int oldtag = interest.IntervalTag;
                if (!newTagMap.ContainsKey(oldtag))
                {
                    int newTag = IntervalDefinitionRule.NextAvailableTagId;
                    
                    newTagMap.Add(oldtag, newTag);
                    interest.IntervalTag = newTag;
                }
                else
                {
                    interest.IntervalTag = newTagMap[oldtag];
                }
                
                IntervalDefinitionRule.AddExistingIntervalMarkerDefinitionRuleInterest(interest);
            }
            
            // now adjust the pointers to intervals (which define the BaseSubLinearEntity2d...
            foreach (LinearEntity2d intervalEntity in new ArrayList(fromEntity.m_linearEntity2dIntervals))
            {
                // A copy is iterated because entities are removed from fromEntity's list. Every
                // in-plan interval drops its active 3d entity, including ones that are not moved.
                // Only entities whose two tags were both remapped change owner.
                LinearEntity2dInPlan inPlanIntervalEntity = intervalEntity as LinearEntity2dInPlan;

                if (inPlanIntervalEntity != null)
                {
                    inPlanIntervalEntity.RemoveActiveLinearEntity3d();
                }
                
                int newTagOn;
                int newTagOff;
                if (newTagMap.TryGetValue(intervalEntity.TagOn, out newTagOn) && 
                    newTagMap.TryGetValue(intervalEntity.TagOff, out newTagOff) )
                {
                    intervalEntity.TagOn = newTagOn;
                    intervalEntity.TagOff = newTagOff;
                    // this will help with the static ones, but I don't know if we'll have to do this for dynamic ones also??
                    fromEntity.m_linearEntity2dIntervals.Remove(intervalEntity);
                    m_linearEntity2dIntervals.Add(intervalEntity);
                    
                }
            }
        }

        internal virtual IntervalDefinition IntervalDefinition
        {
            get
            {
                if (m_intervalDefinitionHolder != null)
                {
                    return m_intervalDefinitionHolder.ObjectReference as IntervalDefinition;
                }

                return null;
            }

            private set
            {
                // Every assignment also touches the entity for persistence.
                m_intervalDefinitionHolder.ObjectReference = value;
                TouchForPersistenceOnly();
            }
        }

        public IntervalDefinitionRule IntervalDefinitionRule
        {
            get
            {
                return m_intervalDefinitionRuleHolder.ObjectReference as IntervalDefinitionRule;
            }
            internal set
            {
                m_intervalDefinitionRuleHolder.ObjectReference = value;
            }
        }

        /// <summary>
        /// Returns the nearest "tag" from base element. The nearest is the nearest point on the linear element.
        /// Two points that are both at the same distance from base geometry return the first item in the base element.
        /// the last element of the base geometry has precedence over linear geometry interior points. This means that 
        /// if this linear geometry is complex and has four sub-elements with a point in common with the base LE, 
        /// the last element of the base ends wins.
        /// </summary>
        internal GeometryTag GetTag(DPoint3d point, bool onInterval = false)
        {
            // With onInterval, the point is read on the flat geometry with compound tags.
            // Otherwise it is read on the base geometry: plain base tags on a root, interval tags
            // on an interval.
            if (onInterval)
            {
                // means that we'll interpret point on this entity including interval handling.
                return GetNearestTagFromPoint(point, GetValidGeometryTagsForBaseAsCompound(FlatGeometry), FlatGeometry);
            }

            // when we hit on the base, we must not consider geometry up to the intervals, we're supposed to interpret the point on the base element.
            if (BaseLinearEntity2d == null)
            {
                return GetNearestTagFromPoint(point, GetValidGeometryTagsForBase(BaseGeometry), BaseGeometry);
            }
            
            return GetNearestTagFromPoint(point, GetValidGeometryTags(BaseGeometry), BaseGeometry);
        }

        internal LinearElement GetGeometry(GeometryTag tag)
        {
            int bidon;
            int bidon2;
            return GetGeometry(tag, out bidon, out bidon2);
        }

        /// <summary>
        /// Gets the geometry corresponding to the given tag.
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="tagCount">outputs the number of elements comprising this structure that are marked with a "base" tag.</param>
        internal LinearElement GetGeometry(GeometryTag tag, out int tagCount, out int tagIndex)
        {
            // the first three IFs were symmetric in the old version. we'll try to leave it as it is for the moment and focus on the case of an entity that has no obvious
            // relation to its base. we'll fix this later, because at the moment this is the only way to hit something on a full addin.
            LinearElement found = GetGeometryFromTag(tag, GetValidGeometryTagsForBaseAsCompound(FlatGeometry), FlatGeometry, out tagCount, out tagIndex);
            
            // The compound lookup is tried first. Base or interval tags are used only when it
            // finds nothing.
            if (found == null)
            {
                // now intervals.
                if (BaseLinearEntity2d == null)
                {
                    found = GetGeometryFromTag(tag, GetValidGeometryTagsForBase(BaseGeometry), BaseGeometry, out tagCount, out tagIndex);
                }
                else
                {
                    found = GetGeometryFromTag(tag, GetValidGeometryTags(BaseGeometry), BaseGeometry, out tagCount, out tagIndex);
                }
            }

            return found;
        }

        ///
        /// providing thet there is no element touching this one...we now build fully joined stuff with the same tags (because we better ignore this same tags often..)
        /// 
        private LinearEntity2d GetAndRemoveIntervalFromPoolStep1(int tagOn, int tagOff)
        {
            //normal approach
            foreach (LinearEntity2d intvlEntity in m_linearEntity2dIntervalsPool)
            {

                // Tags match in either order, and the entity's tags are rewritten to the requested
                // orientation. Returning right after Remove means the ArrayList enumerator is
                // never advanced after the list has changed, which would throw.
                if ((intvlEntity.TagOn == tagOn && intvlEntity.TagOff == tagOff) || (intvlEntity.TagOff == tagOn && intvlEntity.TagOn == tagOff))
                {
                    intvlEntity.TagOn = tagOn;//normalized
                    intvlEntity.TagOff = tagOff;//normalized
                    m_linearEntity2dIntervalsPool.Remove(intvlEntity);
                    return intvlEntity;
                }
            }

            return null;
        }

        /// <summary>
        /// Looser matching, only for entities that no complex rule refers to. A negative requested
        /// tag is a free end. Among pooled entities sharing the other tag, the one whose tag on the
        /// free side is highest (ties go to the later one) is taken, and its free end is rewritten.
        /// Failing that, an entity with a free end and one shared tag is renamed to the requested
        /// tags. Last comes any entity whose free end faces a free end of the request.
        /// </summary>
        private LinearEntity2d GetAndRemoveIntervalFromPoolStep2(int tagOn, int tagOff)
        {
            // one of the edges is free (array start or end)
            if (tagOn < 0)
            {
                double found = tagOn;
                LinearEntity2d candidate = null;
                foreach (LinearEntity2d intvlEntity in m_linearEntity2dIntervalsPool)
                {
                    if (!intvlEntity.HasComplexRuleReferences)
                    {
                        if (intvlEntity.TagOff == tagOff && intvlEntity.TagOn >= found)
                        {
                            candidate = intvlEntity;
                            found = intvlEntity.TagOn;
                        }
                    }
                }

                if (candidate != null)
                {
                    candidate.TagOn = tagOn;//normalized
                    m_linearEntity2dIntervalsPool.Remove(candidate);
                    return candidate;
                }
            }

            if (tagOff < 0)
            {
                double found = tagOff;
                LinearEntity2d candidate = null;
                foreach (LinearEntity2d intvlEntity in m_linearEntity2dIntervalsPool)
                {
                    if (!intvlEntity.HasComplexRuleReferences)
                    {
                        if (intvlEntity.TagOn == tagOn && intvlEntity.TagOff >= found)
                        {
                            candidate = intvlEntity;
                            found = intvlEntity.TagOff;
                        }
                    }
                }

                if (candidate != null)
                {
                    candidate.TagOff = tagOff;//normalized
                    m_linearEntity2dIntervalsPool.Remove(candidate);
                    return candidate;
                }
            }

            foreach (LinearEntity2d intvlEntity in m_linearEntity2dIntervalsPool)
            {
                if (!intvlEntity.HasComplexRuleReferences)
                {
                    if (intvlEntity.TagOn < 0 && intvlEntity.TagOff == tagOff || intvlEntity.TagOff < 0 && intvlEntity.TagOn == tagOn)
                    {
                        intvlEntity.TagOn = tagOn;//normalized
                        intvlEntity.TagOff = tagOff;//normalized
                        m_linearEntity2dIntervalsPool.Remove(intvlEntity);
                        return intvlEntity;
                    }
                }
            }

            foreach (LinearEntity2d intvlEntity in m_linearEntity2dIntervalsPool)
            {
                if (!intvlEntity.HasComplexRuleReferences)
                {
                    if (intvlEntity.TagOn < 0 && tagOff < 0 || intvlEntity.TagOff < 0 && tagOn < 0)
                    {
                        intvlEntity.TagOn = tagOn;//normalized
                        intvlEntity.TagOff = tagOff;//normalized
                        m_linearEntity2dIntervalsPool.Remove(intvlEntity);
                        return intvlEntity;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Final pass, run only after every interval has had its step 2 attempt. It uses the same
        /// test as the last loop of step 2.
        /// </summary>
        private LinearEntity2d GetAndRemoveIntervalFromPoolStep3(int tagOn, int tagOff)
        {
            foreach (LinearEntity2d intvlEntity in m_linearEntity2dIntervalsPool)
            {
                if (!intvlEntity.HasComplexRuleReferences)
                {
                    if (intvlEntity.TagOn < 0 && tagOff < 0 || intvlEntity.TagOff < 0 && tagOn < 0)
                    {
                        intvlEntity.TagOn = tagOn;//normalized
                        intvlEntity.TagOff = tagOff;//normalized
                        m_linearEntity2dIntervalsPool.Remove(intvlEntity);
                        return intvlEntity;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Places pooled entities that complex rules refer to. One whose On tag and Off tag are
        /// both found among the new intervals stays in the pool, since it spans several of them.
        /// One with a single matching end is assigned to that interval, replacing whatever step 1
        /// set there, and is removed from the pool. A copy is iterated because entries are removed.
        /// </summary>
        private void PickComplexComponentIntervals(IEnumerable<Interval> intervalList)
        {
            foreach (LinearEntity2d intvlEntity in new ArrayList(m_linearEntity2dIntervalsPool))
            {
                if (intvlEntity.HasComplexRuleReferences)
                {
                    Interval pOn = null;
                    Interval pOff = null;
                    foreach (Interval intvl in intervalList)
                    {
                        if (intvl.OnMarker.MarkerTag == intvlEntity.TagOn)
                        {
                            pOn = intvl;
                        }
                        if (intvl.OffMarker.MarkerTag == intvlEntity.TagOff)
                        {
                            pOff = intvl;
                        }
                    }

                    if (pOn != null && pOff != null)
                    {
                        continue;
                    }

                    if (pOn != null)
                    {
                        pOn.Entity = intvlEntity;
                    }
                    else if (pOff != null)
                    {
                        pOff.Entity = intvlEntity;
                    }
                    else
                    {
                        continue;
                    }
                    m_linearEntity2dIntervalsPool.Remove(intvlEntity);
                }

            }

        }
        /// <summary>
        /// Reclaims pooled entities for the new intervals, so existing objects are reused rather
        /// than rebuilt. The order matters. Exact or swapped tag matches go first, so a looser
        /// match cannot take an entity that exactly fits another interval. Complex-rule components
        /// are placed next by one matching end. Only then are entities with free (negative) ends
        /// stretched to fit. Each reclaimed entity leaves the pool.
        /// </summary>
        private void GetIntervalsFromPool(IEnumerable<Interval> intervalList)
        {
            foreach (Interval intvl in intervalList)
            {
                intvl.Entity = GetAndRemoveIntervalFromPoolStep1(intvl.OnMarker.MarkerTag, intvl.OffMarker.MarkerTag);
            }

            PickComplexComponentIntervals(intervalList);

            foreach (Interval intvl in intervalList)
            {
                if (intvl.Entity == null)
                {
                    intvl.Entity = GetAndRemoveIntervalFromPoolStep2(intvl.OnMarker.MarkerTag, intvl.OffMarker.MarkerTag);
                }
            }

            foreach (Interval intvl in intervalList)
            {
                if (intvl.Entity == null)
                {
                    intvl.Entity = GetAndRemoveIntervalFromPoolStep3(intvl.OnMarker.MarkerTag, intvl.OffMarker.MarkerTag);
                }
            }

        }

        /// <summary>
        /// In a plan or long-section space, a featurized entity is built from this entity's current
        /// Geometry, and callers assign the interval geometry afterwards. Pieces whose two tags are
        /// both negative get no object settings. Otherwise, including when NamedEntitySet is null,
        /// a shallow copy is used. The tags are set last.
        /// </summary>
        private LinearEntity2d CreateLinearEntity2d(int tagOn, int tagOff)
        {
            LinearEntity2d newInstance = null;

            if (NamedEntitySet != null)
            {
                PlanSpace planSpace = GeometricSpace as PlanSpace;

                LinearElement linearElt = this.Geometry;

                if (planSpace != null && linearElt != null)
                {
                    // if it is not the synthetic intervals, we must save featurization information. Otherwise not.
                    ObjectSettings featureDefinition = (tagOn < 0 && tagOff < 0) ? null : (this.ObjectSettings);
                    newInstance = planSpace.GetFeaturizedLinearEntity2dInPlanFactory(Name, new TempIntervalFactory(featureDefinition)).CreateLinearEntity2d(linearElt);
                    newInstance.ObjectSettings = featureDefinition;
                }
                else
                {
                    LongSectionSpace longSection = GeometricSpace as LongSectionSpace;
                    linearElt = Geometry;
                    if (longSection != null && linearElt != null)
                    {
                        ObjectSettings featureDefinition = (tagOn < 0 && tagOff < 0) ? null : this.ObjectSettings;
                        ProfileEntity pEntity = longSection.GetFeaturizedProfileEntityFactory(Name, new TempIntervalFactory(featureDefinition)).CreateProfileEntity(linearElt as ProfileElement);
                        pEntity.ObjectSettings = featureDefinition;
                        newInstance = pEntity;
                    }
                }
            }

            if (newInstance == null)
            {
                newInstance = ShallowCopy();
            }


            newInstance.TagOn = tagOn;
            newInstance.TagOff = tagOff;

            return newInstance;
        }

        ////////////////////////////////////////////////////
        private IntervalMarker GetMarkerOn(IEnumerable<IntervalMarker> newIntervalsList, int tag)
        {

            foreach (IntervalMarker intervalMarker in newIntervalsList)
            {
                if (intervalMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On && intervalMarker.MarkerTag == tag)
                {
                    return intervalMarker;
                }
            }

            return null;
        }
        private IntervalMarker GetMarkerOff(IEnumerable<IntervalMarker> newIntervalsList, int tag)
        {
            foreach (IntervalMarker intervalMarker in newIntervalsList)
            {
                if ((intervalMarker.MarkerType == IntervalDefinition.IntervalMarkerType.Off) && (intervalMarker.MarkerTag == tag))
                {
                    return intervalMarker;
                }
            }

            return null;
        }


        /// <summary>
        /// The entity is made valid again. Every interval from the one whose On tag is entity.TagOn
        /// through the one whose Off tag is entity.TagOff, inclusive, is flagged as construction,
        /// in list order. Every Interval.Entity must already be set.
        /// </summary>
        private void ProcessComplexRuleComponent(List<Interval> lIntervals, LinearEntity2d entity)
        {
            entity.State = State.Valid; // to softer
            int tagOn = entity.TagOn;
            int tagOff = entity.TagOff;
            bool inRange = false;
            foreach (Interval intrvMarker in lIntervals)
            {
                if (intrvMarker.OnMarker.MarkerTag == tagOn)
                {
                    inRange = true;
                }

                if (inRange)
                {
                    intrvMarker.Entity.GeometryClass = GeometryClass.Construction;
                }

                if (intrvMarker.OffMarker.MarkerTag == tagOff)
                {
                    inRange = false;
                }
            }

        }

        /// <summary>
        /// Expects the paired list from GetFinalListOfIntervals, starting with an On. An Off
        /// reached first would find startMarker still null.
        /// </summary>
        private void UpdateIntervals(bool intervalIsHiddenWholeElement, IEnumerable<IntervalMarker> newIntervalsList)
        {
            List<LinearEntity2d> basicList = new List<LinearEntity2d>();


            IntervalMarker startMarker = null;
            int count = -1;
            List<Interval> lInterval = new List<Interval>();
            foreach (IntervalMarker intrvMarker in newIntervalsList)
            {
                if (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                {
                    // Note that the off marker tag is the same as its own
                    count++;
                    // Pairs are numbered 0, 1, 2 in list order, and the number is written into
                    // both markers of the pair.
                    startMarker.IntervalIndex = count;
                    intrvMarker.IntervalIndex = count;

                    // ElementGeometry is null when the piece is trimmed below
                    // TRIMMING_LENGTH_TOLERANCE.
                    lInterval.Add(new Interval(startMarker, intrvMarker, GetIntervalGeometry(startMarker.Position, intrvMarker.Position, startMarker.ExtendType, intrvMarker.ExtendType)));
                }

                if (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                {
                    startMarker = intrvMarker;
                }
            }


            // Runs before the creation loop, so only intervals with nothing reclaimable get a new
            // entity.
            GetIntervalsFromPool(lInterval);

            foreach (Interval intvl in lInterval)
            {
                if (intvl.Entity == null)
                {
                    intvl.Entity = CreateLinearEntity2d(intvl.OnMarker.MarkerTag, intvl.OffMarker.MarkerTag);
                }
                else
                {
                    intvl.Entity.State = State.Valid;
                }

                // A piece that was trimmed away still keeps an entity in the active list. It gets
                // a zero-length line and State.UnDefined.
                if (intvl.ElementGeometry == null)
                {
                    // Build a degenerate entity at an interesting position. Thus, we won't have to set it back to active.
                    DPoint3d Pt = BaseGeometry.GetPointAtDistanceOffset(BaseGeometry.GetDistanceFromParameter(startMarker.Position), 0).Coordinates;
                    LinearElement degenerateElement = new Line(Pt, Pt);

                    intvl.Entity.AssignGeometryNoClone(degenerateElement);
                    intvl.Entity.State = State.UnDefined;
                }
                else
                {
                    intvl.Entity.AssignGeometryNoClone(intvl.ElementGeometry);
                    intvl.Entity.State = State;

                    // Entities tied to a complex rule, directly or through their base, are always
                    // construction geometry. Other entities are construction only when the whole
                    // element is hidden.
                    if (intvl.Entity.HasComplexRuleReferences || (intvl.Entity.BaseLinearEntity2d != null && intvl.Entity.BaseLinearEntity2d.HasComplexRuleReferences)) // complex rule support or "rule on full" on complex
                    {
                        //the interval must be hidden if the base entity is an Arc, a Line or a Spiral. We don't have to test these cases because for now if and only if the base entity is part
                        //of a ruled compled, so its base entity is itself. Until this is fixed, we assume that the aggregated construction rule for a complex suits all 
                        //its constituent entities. Moreover the Void element type suits all the resulting entities (no use/draw). 
                        //This should change in the future.
                        intvl.Entity.GeometryClass = GeometryClass.Construction;
                    }
                    else if (intervalIsHiddenWholeElement)
                    {
                        intvl.Entity.GeometryClass = GeometryClass.Construction;
                    }
                    else
                    {
                        intvl.Entity.GeometryClass = GeometryClass.Normal;
                    }
                }
                basicList.Add(intvl.Entity);
            }


            // Update trimming status of others : Hidden in the intervals.
            for (int i = 0; i < IntervalPoolCount; i++)
            {
                // Pool entities not reclaimed above stay pooled. They become UnDefined unless a
                // complex rule refers to them, and their geometry is recomputed from the new
                // markers. A missing marker falls back to 0 or to the entity's own parameter span.
                // This loop runs after every Interval has an entity, which
                // ProcessComplexRuleComponent relies on.
                LinearEntity2d entity = GetIntervalFromPoolAt(i);

                if (entity.HasComplexRuleReferences == false)
                {
                    entity.State = State.UnDefined;
                }
                else // This is the replication of the code of the soft intervals above.
                {
                    ProcessComplexRuleComponent(lInterval, entity);
                }


                LinearElement interval;

                IntervalMarker markerOn = GetMarkerOn(newIntervalsList, entity.TagOn);
                IntervalMarker markerOff = GetMarkerOff(newIntervalsList, entity.TagOff);

                double positionOn = (markerOn == null) ? 0 : markerOn.Position;
                double positionOff = (markerOff == null) ? entity.BaseGeometry.ParameterDifference : markerOff.Position;

                ExtendType extentTypeOn = (markerOn == null) ? ExtendType.PreserveGeometry : markerOn.ExtendType;
                ExtendType extentTypeOff = (markerOff == null) ? ExtendType.PreserveGeometry : markerOff.ExtendType;

                interval = GetIntervalGeometry(positionOn, positionOff, extentTypeOn, extentTypeOff);

                // A piece trimmed to nothing leaves the entity's previous geometry in place.
                if (interval != null)
                {
                    entity.AssignGeometry(interval);
                }
            }





            // Update ElementIntervals
            if (LinearEntity2dIntervalsList.Count != basicList.Count)
            {
                // Size differs: the list is refilled in basicList order, and an entity listed
                // twice is added only once.
                LinearEntity2dIntervalsList.Clear();
                foreach (LinearEntity2d entity in basicList)
                {
                    if (LinearEntity2dIntervalsList.Contains(entity) == false)
                    {
                        LinearEntity2dIntervalsList.Add(entity);
                    }
                }
            }
            else
            {
                // Remove unexisting stuff
                for (int i = LinearEntity2dIntervalsList.Count - 1; i >= 0; i--)
                {
                    // Same size: entries that basicList does not hold are dropped, then any entry
                    // not at its basicList index. Only if that shortens the list is it rebuilt, so
                    // an unchanged list keeps its entries untouched.
                    if (basicList.IndexOf(LinearEntity2dIntervalsList[i] as LinearEntity2d) == -1)
                    {
                        LinearEntity2dIntervalsList.RemoveAt(i);
                    }
                }

                // Put things at the right place
                for (int i = 0; i < basicList.Count; i++)
                {
                    int pos = LinearEntity2dIntervalsList.IndexOf(basicList[i]);
                    if (pos != -1 && (pos != i))
                    {
                        LinearEntity2dIntervalsList.Remove(basicList[i]);
                    }
                }

                if (LinearEntity2dIntervalsList.Count != basicList.Count)
                {
                    LinearEntity2dIntervalsList.Clear();
                    foreach (LinearEntity2d entity in basicList)
                    {
                        if (LinearEntity2dIntervalsList.Contains(entity) == false)
                        {
                            LinearEntity2dIntervalsList.Add(entity);
                        }
                    }
                }

            }


            // Update Intervals
            SetIntervals(newIntervalsList);
        }

        /// <summary>
        /// just a quick hack before we have all the infrastructure for this solved.
        /// </summary>
        private IEnumerable<IntervalMarker> FixEnds(IEnumerable<IntervalMarker> rawIntervals)
        {
            // Works on a copy, so the caller's sequence is not changed. Positions are taken to run
            // from 0 to BaseGeometry.ParameterDifference.
            List<IntervalMarker> list = new List<IntervalMarker>(rawIntervals);
            LinearElement baseEntity = BaseGeometry;
            LinearElement clone = baseEntity.Clone();
            
            // Adding pool elements if they were referenced by complex rules
            // to be able to help building the correct intervals around
            foreach (LinearEntity2d instance in m_linearEntity2dIntervalsPool)
            {
                // For a complex-referenced pooled entity, each of the four end tags gets its
                // marker restored. Tag -1 and tag 999999 are restored at 0; tag -2 and tag 999998
                // at ParameterDifference. The list is re-sorted after each entity.
                if (instance.HasComplexRuleReferences)
                {
                    if (instance.TagOn == UndefinedMarkerTagOn)
                    {
                        list.Insert(0, new IntervalMarker(0, IntervalDefinition.IntervalMarkerType.On, UndefinedMarkerTagOn, ExtendType.PreserveGeometry));
                    }
                    if (instance.TagOff == (UndefinedMarkerTagOn + TagShift))
                    {
                        list.Insert(0, new IntervalMarker(0, IntervalDefinition.IntervalMarkerType.Off, (UndefinedMarkerTagOn + TagShift), ExtendType.PreserveGeometry));  // to be normalized in below loop
                    }
                    if (instance.TagOff == UndefinedMarkerTagOff)
                    {
                        list.Insert(0, new IntervalMarker(baseEntity.ParameterDifference, IntervalDefinition.IntervalMarkerType.Off, UndefinedMarkerTagOff, ExtendType.PreserveGeometry)); // to be normalized in below loop
                    }
                    if (instance.TagOn == (UndefinedMarkerTagOff + TagShift))
                    {
                        list.Insert(0, new IntervalMarker(baseEntity.ParameterDifference, IntervalDefinition.IntervalMarkerType.On, (UndefinedMarkerTagOff + TagShift), ExtendType.PreserveGeometry));// to be normalized in below loop
                    }


                    list.Sort();
                }
            }

            if (list.Count > 0)
            {
                IntervalMarker item = list[0];  // remove leading off intervals that have no effect since they don't fall inside the base geometry.
                // Handles leading Off markers. One past the start gets an On at 0, tagged -1,
                // inserted in front of it, so the stretch from the base start becomes a piece. One
                // before the start is dropped if it is alone, or if the next marker lies past the
                // base end or is another Off; otherwise it is kept. One exactly at 0 stays.
                while (item.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                {
                    if (item.Position > 0.0)
                    {
                        // (1) this should never happen. 
                        list.Insert(0, new IntervalMarker(0.0, IntervalDefinition.IntervalMarkerType.On, UndefinedMarkerTagOn, item.ExtendType));
                        break;
                    }
                    else if (item.Position < 0.0)
                    {
                        // just remove it. It won't be returned by the low level APIs and things will be needed.
                        if (list.Count == 1)
                        {
                            list.Remove(item);
                            break;
                        }
                        else
                        {
                            IntervalMarker next = list[1];
                            if (next.Position > baseEntity.ParameterDifference || next.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                            {
                                // this is an interval that belongs to the base and does not roll over an extending before the first point.
                                list.Remove(item);
                            }
                        }
                    }
                    // Stops when the head did not change this pass. Without this check, a kept
                    // marker would loop forever.
                    if (item == list[0])
                    {
                        break; // infinite loop
                    }
                    item = list[0];
                }//while (item.MarkerType == IntervalDefinition.IntervalMarkerType.Off)

            }

            if (list.Count > 0)
            {
                IntervalMarker item = list[list.Count - 1];  // remove trailing on intervals that have no effect since they don't fall inside the base geometry.
                // Trailing On markers mirror the leading case. One before the end gets an Off at
                // ParameterDifference, tagged -2, appended after it. One past the end is removed.
                // One exactly at the end stays.
                while (item.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                {
                    if (item.Position < baseEntity.ParameterDifference)
                    {
                        // (1) this should never happen. 
                        list.Add(new IntervalMarker(clone.ParameterDifference, IntervalDefinition.IntervalMarkerType.Off, UndefinedMarkerTagOff, item.ExtendType));
                        break;
                    }
                    else if (item.Position > baseEntity.ParameterDifference)
                    {
                        // just remove it. It won't be returned by the low level APIs and things will be needed.
                        if (list.Count == 1)
                        {
                            list.Remove(item);
                            break;
                        }
                        else
                        {
                            IntervalMarker previous = list[list.Count - 2];
                            if (previous.Position < 0.0 || item.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                            {
                                // this is an interval that belongs to the base and does not roll over an extending before the first point.
                                list.Remove(item);
                            }
                        }
                    }
                    if (item == list[list.Count - 1])
                    {
                        break; // infinite loop
                    }
                    item = list[list.Count - 1];
                }//while (item.MarkerType == IntervalDefinition.IntervalMarkerType.On)
            }
            // Sorted again because inserts went to the front or the back.
            list.Sort();
            return list;

        }
        /// <summary>
        /// Turns raw markers into strict On/Off pairs. Each On opens a piece. An On that arrives
        /// while a piece is open closes it with a synthetic Off at the same position, tagged with
        /// the On tag plus TagShift. Each Off closes the open piece and leaves behind a synthetic
        /// On at its position, tagged with the Off tag plus TagShift. That synthetic On becomes a
        /// piece only if another Off follows before any On. Example: On(t1,10), On(t2,30),
        /// Off(t2,40) gives 10..30, closed by an Off tagged t2+1000000, and then 30..40. An Off
        /// reached before any On yields nothing, and so does a trailing On with no Off.
        /// </summary>
        private IList<IntervalMarker> GetFinalListOfIntervals(IEnumerable<IntervalMarker> rawListOfIntervals, bool keepAtLeastOneInterval, out bool noIntervalFound)
        {
            IntervalMarker startMarker = null;

            IEnumerable<IntervalMarker> rawIntervals = FixEnds(rawListOfIntervals);

            List<IntervalMarker> finalList = new List<IntervalMarker>();

            bool startFound = false;
            noIntervalFound = false;

            foreach (IntervalMarker intrvMarker in rawIntervals)
            {

                if (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                {
                    if (startMarker != null)
                    {
                        // to normalize.
                        finalList.Add(startMarker);
                        finalList.Add(intrvMarker);
                        int tagOn = intrvMarker.MarkerTag + TagShift;
                        startMarker = new IntervalMarker(intrvMarker.Position, IntervalDefinition.IntervalMarkerType.On, tagOn, intrvMarker.ExtendType);
                    }
                    startFound = false;

                }
                else if (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                {
                    if (startFound && startMarker != null)
                    {
                        int tagOff = intrvMarker.MarkerTag + TagShift;
                        IntervalMarker endMarker = new IntervalMarker(intrvMarker.Position, IntervalDefinition.IntervalMarkerType.Off, tagOff, intrvMarker.ExtendType);

                        finalList.Add(startMarker);
                        finalList.Add(endMarker);
                    }

                    startMarker = intrvMarker;
                    startFound = true;
                }
            }

            // The pseudo pair carries tags -1 and -2, and noIntervalFound reports it.
            // IsFullBaseInterval recognises exactly this pair.
            if (finalList.Count == 0 && keepAtLeastOneInterval) // when we copy an element, where the pool contains an invalid element where tags are -1/-2, the final list would 
            {
                // be empty and this returns an element without interval which must not be confused with a 0 length hidden element.
                // Add the intervals list created from active intervals
                finalList.Add(new IntervalMarker(0, IntervalDefinition.IntervalMarkerType.On, UndefinedMarkerTagOn, ExtendType.PreserveGeometry));
                finalList.Add(new IntervalMarker(BaseGeometry.ParameterDifference, IntervalDefinition.IntervalMarkerType.Off, UndefinedMarkerTagOff, ExtendType.PreserveGeometry));
                noIntervalFound = true;
            }

            return finalList;




        }

        //Logging
        private static string GetIndentString(int indent)
        {
            string indentStr = string.Empty;

            for (int i = 0; i < indent; i++)
            {
                indentStr += " ";
            }

            return indentStr;
        }


        private void LogMarkers(int indent, string title, IEnumerable<IntervalMarker> en)
        {
            Log.trace(GetIndentString(indent) + "------------------------------------------------------------------------------------------------");
            Log.trace(GetIndentString(indent) + title + ":");

            foreach (IntervalMarker marker in en)
            {
                Log.trace(GetIndentString(indent + 4) + "    Distance = {0}, Type = {1}, Tag = {2}", marker.Position, marker.MarkerType, marker.MarkerTag);
            }
            Log.trace(GetIndentString(indent) + "------------------------------------------------------------------------------------------------");
        }

        private void LogEntity(int indent, string prefix)
        {
            if (Geometry == null)
            {
                Log.trace(GetIndentString(indent) + prefix + ": ID [{0}], Tags [{1}, {2}]", DebugID, TagOn, TagOff);
            }
            else
            {
                Log.trace(GetIndentString(indent) + prefix + ": ID [{0}], Tags [{1}, {2}], [{3} : {4}]", DebugID, TagOn, TagOff, Geometry.StartPoint.Coordinates, Geometry.EndPoint.Coordinates);
            }
        }

        private void LogEntityList(int indent, string title, IList list)
        {
            Log.trace(GetIndentString(indent) + "------------------------------------------------------------------------------------------------");
            if (list.Count == 0)
            {
                Log.trace(GetIndentString(indent) + title + ": EMPTY");
            }
            else
            {
                Log.trace(GetIndentString(indent) + title + ":");
            }

            for (int i = 0; i < list.Count; i++)
            {
                (list[i] as LinearEntity2d).LogEntity(indent + 4, i.ToString());

            }

            Log.trace(GetIndentString(indent) + "------------------------------------------------------------------------------------------------");
        }

        private void LogIntervalsPool(int indent, string title)
        {
            LogEntityList(indent, title, m_linearEntity2dIntervalsPool);
        }

        private void LogIntervals(int indent, string title)
        {
            LogEntityList(indent, title, m_linearEntity2dIntervals);
        }

        //Logging
        internal void ProcessIntervals(IEnumerable<IntervalMarker> rawListOfInterval, bool keepAtLeastOneInterval)
        {
            bool foundAllHiddenInterval;
            // Active intervals go back to the pool first, so UpdateIntervals can reclaim them by
            // tag. They stay in m_linearEntity2dIntervals until that list is rebuilt.
            foreach (LinearEntity2d linearIntervalEntity in this.Intervals)
            {
                AddIntervalInPool(linearIntervalEntity);
            }

            IList<IntervalMarker> newIntervalsList = GetFinalListOfIntervals(rawListOfInterval, keepAtLeastOneInterval, out foundAllHiddenInterval);

            // When a single complex-referenced interval is about to become several, the complex
            // rule entry is pointed at that interval before the list is rebuilt.
            if (IntervalsCount == 1)
            {
                if (HasComplexRuleReferences)
                {
                    if (newIntervalsList.Count > 2) // avoid complex trimmed regression which enters here in default code.
                    {
                        ComplexRuleEntry entry = ComplexRuleEntry.GetFromLinearEntity2d(this);
                        if (entry != null)
                        {
                            entry.SetReference(GetIntervalAt(0));
                        }
                    }
                }
            }


            // The whole element counts as hidden only when the fallback pseudo pair was used and
            // the raw list held exactly one marker. The raw sequence is enumerated again here.
            UpdateIntervals(foundAllHiddenInterval && rawListOfInterval.Count() == 1, newIntervalsList);

        }

        protected override void AddDependentEntitiesInternal(AddRelatedEntityDelegate addEntity)
        {
            base.AddDependentEntitiesInternal(addEntity, this.AllRuleReferences);
            foreach (IRule r in this.AllRuleReferencesStrict)
            {
                BaseGeometricRule rule = r as BaseGeometricRule;
                if (rule != null && rule.EmbeddedRule != null)
                {
                    foreach (Entity e in rule.EmbeddedRule.TargetEntities)
                    {
                        addEntity(e, rule.EmbeddedRule);
                    }
                }
            }
        }

        /// <summary>
        /// A missing definition is created, and the new rule replaces any previous rule reference.
        /// A null start or end becomes an empty marker definition.
        /// </summary>
        internal IntervalDefinitionRule AddIntervalDefinition(IntervalMarkerDefinition start, IntervalMarkerDefinition end)
        {
            if (IntervalDefinition == null)
            {
                IntervalDefinition = new IntervalDefinition();
            }
            IntervalDefinitionRule rule = new IntervalDefinitionRule(GeometricSpace.GeometricModel.CivilModel, start == null ? new IntervalMarkerDefinition() : start,
                end == null ? new IntervalMarkerDefinition() : end, IntervalDefinition);
            IntervalDefinitionRule = rule;
            return rule;
        }

        internal IntervalDefinitionRule AddIntervalDefinition()
        {
            if (IntervalDefinition == null)
            {
                IntervalDefinition = new IntervalDefinition();
            }
            IntervalDefinitionRule rule = new IntervalDefinitionRule(GeometricSpace.GeometricModel.CivilModel, IntervalDefinition);
            IntervalDefinitionRule = rule;
            return rule;
        }

        /// <summary>
        /// For an interval, the base's trimmed element and the entities bounding this interval
        /// become roots through the base's rule.
        /// </summary>
        protected override void AddRootEntitiesInternal(AddRelatedEntityDelegate addEntity)
        {
            base.AddRootEntitiesInternal(addEntity);
            if (BaseLinearEntity2d != null)
            {
                IntervalDefinitionRule rule = BaseLinearEntity2d.IntervalDefinitionRule;
                if (rule != null)
                {
                    addEntity(rule.ElementToTrim, rule);
                    Entity intervalStart = rule.GetStartEntityForInterval(this);
                    if (intervalStart != null)
                    {
                        addEntity(intervalStart, rule);
                    }
                    Entity intervalEnd = rule.GetEndEntityForInterval(this);
                    if (intervalEnd != null)
                    {
                        addEntity(intervalEnd, rule);
                    }
                }
            }
        }

        /// <summary>
        /// Finds the first pooled entity referenced by complexRule whose range strictly contains
        /// def's marker, and returns the pieces on either side. Example: with a pooled entity over
        /// 0..100 and an On marker at 40, lin1 runs from its On tag to the Off marker at 40, and
        /// lin2 from the On at 40 to its Off tag. Returns null, with both outputs null, when no
        /// entity contains the marker.
        /// </summary>
        internal ComplexRuleEntry GetSplitIntervals(IComplexRule complexRule, IntervalMarkerDefinition def, out LinearEntity2d lin1, out LinearEntity2d lin2) 
        {
            lin1 = null;
            lin2 = null;

            foreach (LinearEntity2d instance in m_linearEntity2dIntervalsPool)
            {
                if (instance.HasComplexRuleReferences)
                {
                    foreach (IComplexRule rule in instance.GetComplexRuleReferences())
                    {
                        if (rule == complexRule)
                        {
                            int tagOn = instance.TagOn;
                            int tagOff = instance.TagOff;
                            double currentStartPosition = IntervalDefinition.GetBeginPositionByTag(tagOn);
                            double currentEndPosition = IntervalDefinition.GetEndPositionByTag(tagOff);

                            IntervalMarker intervalMarker = IntervalDefinition.GetIntervalMarkerByTag(def.IntervalTag);

                            double position = intervalMarker.Position;

                            if (position > currentStartPosition && position < currentEndPosition)
                            {
                                IntervalMarker imEnd;
                                IntervalMarker imStart;

                                if (intervalMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                                {
                                    imEnd = IntervalDefinition.GetEndIntervalMarkerByPosition(intervalMarker.Position);
                                    imStart = intervalMarker;
                                }
                                else
                                {
                                    imEnd = intervalMarker;
                                    imStart = IntervalDefinition.GetStartIntervalMarkerByPosition(intervalMarker.Position);
                                }

                                lin1 = GetIntervalBetweenTagsInActiveListFirst(tagOn, imEnd.MarkerTag);
                                lin2 = GetIntervalBetweenTagsInActiveListFirst(imStart.MarkerTag, tagOff);

                                return rule.ComplexRuleHelper.GetComplexRuleEntry(instance);

                            }
                        }

                    }
                }
            }

            return null;
        }

        /// <summary>
        /// True for the -1/-2 pseudo interval and for any piece with both ends free.
        /// </summary>
        internal bool IsStartEndInterval
        {
            get
            {
                return (BaseLinearEntity2d != null && TagOff < 0 && TagOn < 0);
            }
        }

        /// <summary>
        /// A complex is rebuilt from its nested leaves, so SubComponentIndex counts leaves, as the
        /// tag lists do. Simple elements use index 0. An index past the end, or no sub-component
        /// (-1), is clamped to the last tag. Empty or null tags give null.
        /// </summary>
        private static GeometryTag GetNearestTagFromPoint(DPoint3d point, List<GeometryTagBucket> tags, LinearElement linearElement)
        {
            if (tags != null)
            {
                LinearComplex complex = linearElement as LinearComplex;
                ProfileComplex proComplex = linearElement as ProfileComplex;
                int tagIndex = -1;

                if (complex != null || proComplex != null)
                {
                    if (complex != null)
                    {
                        // we create a nested LE for process both base data and interval data in the same way (two levels nesting for base data with intervals.
                        // which is not the case for a normal complex)
                        complex = new LinearComplex(complex.GetNestedSubLinearElements());
                        tagIndex = complex.ProjectPointOnPerpendicular(point).SubComponentIndex;
                    }
                    else if (proComplex != null)
                    {
                        proComplex = new ProfileComplex(proComplex.GetNestedSubProfileElements());
                        tagIndex = proComplex.ProjectPointOnPerpendicular(point).SubComponentIndex;
                    }
                }
                else
                {
                    tagIndex = 0;
                }

                if (tagIndex == -1)
                {
                    tagIndex = tags.Count - 1;
                }
                else if (tagIndex >= tags.Count)
                {
                    tagIndex = tags.Count - 1;
                }
                
                if (tags.Count > 0)
                {
                    return tags[tagIndex].GeometryTag;
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// For the "BASE" tag, the pieces of every matching bucket are joined into one complex.
        /// Each matched bucket is then replaced in the caller's list by an ignore tag, so the list
        /// passed in is modified. When nothing is found, the result is null and tagIndex is
        /// int.MinValue. A single tag equal to tag returns linearElement itself. A simple element
        /// with several tags gives null and tagCount 0.
        /// </summary>
        private static LinearElement GetGeometryFromTag(GeometryTag tag, List<GeometryTagBucket> tags, LinearElement linearElement, out int tagCount, out int tagIndex)
        {
            if (tags != null)
            {
                tagCount = tags.Count;

                LinearComplex complex = linearElement as LinearComplex;
                ProfileComplex proComplex = (complex == null)? linearElement as ProfileComplex : null;

                if (tag.Name == "BASE") // a full base selection should return a LE that represents the original geometry, WITHOUT intervals.
                {
                    List<LinearElement> sub = new List<LinearElement>();

                    for (int i = 0; i < tags.Count; i++)
                    {
                        if (tags[i].GeometryTag.Equals(tag))
                        {
                            LinearElement subLinearElement = (complex != null)? GeometryTag.GetGeometryFromTag(tag, tags, complex) : GeometryTag.GetGeometryFromTag(tag, tags, proComplex);
                            if (subLinearElement != null)
                            {
                                sub.Add(subLinearElement);
                            }
                            
                            tags[i] = new GeometryTagBucket(tags[i].SourceIndex, GeometryTag.CreateIgnore()); 
                        }
                    }

                    if (sub.Count == 0)
                    {
                        tagIndex = int.MinValue;
                        return null;
                    }
                    else if (proComplex != null)
                    {
                        int j = 0;

                        ProfileElement[] subBases = new ProfileElement[sub.Count];
                        foreach(LinearElement e in sub)
                        {
                            subBases[j++] = e as ProfileElement;
                        }
                        tagIndex = 0;
                        return new ProfileComplex(subBases);
                    }
                    else
                    {
                        tagIndex = 0;
                        return new LinearComplex(sub.ToArray());
                    }
                }
                else if (tags.Count == 1 && tags[0].GeometryTag.Equals(tag))
                {
                    //if there is only <<<<<one>>>>> tag we just 
                    //return the original linear element as it is
                    tagIndex = 0;
                    return linearElement;
                }
                else
                {
                    if (complex != null)
                    {   // now trim around the specific element which is relevant.
                        return GeometryTag.GetGeometryFromTag(tag, tags, complex, out tagIndex);
                    }
                    else if (proComplex != null)
                    {   // now trim around the specific element which is relevant.
                        return GeometryTag.GetGeometryFromTag(tag, tags, proComplex, out tagIndex);
                    }
                }
            }

            tagCount = 0;
            tagIndex = int.MinValue;
            return null;
        }


        /// <summary>
        /// Requires a base. The leaves of the base's geometry are numbered in UserData before
        /// extension, so each leaf can be traced back to a base tag.
        /// </summary>
        private LinearElement BaseIntervalExtendedGeometryWithElementsIndexed
        {
            get
            {
                LinearElement linearElement = BaseLinearEntity2d.BaseGeometry;
                SetGeometryUserData(ref linearElement);

                return GetExtendedIntervalBaseGeometry(linearElement);
            }
        }

        private IEnumerable<IntervalMarker> IntervalMarkers
        {
            get
            {
                if (IntervalDefinition == null)
                {
                    return null;
                }

                return IntervalDefinition.Intervals;
            }
        }

        private class TempIntervalFactory : IFeatureFactory
        {
            private ObjectSettings m_featureDef;
            public TempIntervalFactory(ObjectSettings featureDef)
            {
                m_featureDef = featureDef;
            }

            public FeaturizedEntity CreateFeature(FeaturizedEntity entity)
            {
                entity.ObjectSettings = m_featureDef;
                return entity;
            }
        }
        /// <summary>
        /// this is used specifically in ProcessIntervals, which is in turn only used in this class.
        /// </summary>
        private class Interval
        {
            public IntervalMarker OnMarker;
            public IntervalMarker OffMarker;
            public LinearElement ElementGeometry;
            public LinearEntity2d Entity;

            public Interval(IntervalMarker onMarker, IntervalMarker offMarker, LinearElement elementGeometry)
            {
                OnMarker = onMarker;
                OffMarker = offMarker;
                ElementGeometry = elementGeometry;
            }
        }

        /// <summary>
        /// One piece per On marker; pieces that were trimmed away are skipped. None left gives the
        /// base geometry, one gives that piece, and more give a complex. The complex is a
        /// ProfileComplex when the first piece is a profile element, and then every piece is cast
        /// to ProfileElement.
        /// </summary>
        private LinearElement EvaluateGeometry()
        {
            if (BaseGeometry == null)
            {
                return null;
            }

            IntervalDefinition def = IntervalDefinition;

            // If there is no intervals, the element manages the base geometry O.K.
            // (I think, if there is no definition, there is no interval, so this is redundant, should be.
            if (def == null)
            {
                return BaseGeometry;
            }

            IEnumerable<IntervalMarker> markers = def.Intervals; // these are the markers that define the position of the intervals (start/stop pairs, so "on" and "off")

            List<LinearElement> linearElements = new List<LinearElement>();

            foreach (IntervalMarker intrvMarker in markers)
            {
                if (intrvMarker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                {
                    LinearElement interval = GetIntervalGeometry(intrvMarker.MarkerTag);
                    if (interval != null)
                    {
                        linearElements.Add(interval);
                    }
                }
            }

            if (linearElements.Count == 0)
            {
                return BaseGeometry;
            }
            else if (linearElements.Count == 1)
            {
                return linearElements[0];
            }
            else if (linearElements[0] is ProfileElement)
            {
                List<ProfileElement> profileElements = new List<ProfileElement>();

                foreach (ProfileElement p in linearElements)
                {
                    profileElements.Add(p);
                }

                return new ProfileComplex(profileElements.ToArray());
            }
            else
            {
                return new LinearComplex(linearElements.ToArray());
            }
        }

        /// <summary>
        /// Closed elements are returned unchanged. With PreserveGeometry, a spiral or a complex
        /// that starts with a spiral goes the ExtendBeginByLineOrTrim way instead. A circle is
        /// first turned into an arc of the same sweep. Other extend types skip these checks. The
        /// parameter call gets -position: position 10 gives -10, position -30 gives 30.
        /// </summary>
        private LinearElement TrimOrExtendBegin(LinearElement element, double position, ExtendType extendType)
        {
            //SPECIAL CASE: Closed linear element : Extend/Trim should do nothing on such entites.
            LinearElement cloneLe = element;
            if (cloneLe.IsClosed)
            {
                return cloneLe;
            }

            ExtendType extendTypeReal = extendType;

            if (extendTypeReal == ExtendType.PreserveGeometry)
            {
                Spiral spiral = cloneLe as Spiral;
                if (spiral != null)
                {
                    extendTypeReal = ExtendType.Reserved;
                }
                else
                {
                    LinearComplex linearComplex = cloneLe as LinearComplex;

                    if (linearComplex != null)
                    {
                        if (linearComplex.GetSubLinearElements()[0] is Spiral)
                        {
                            extendTypeReal = ExtendType.Reserved;
                        }
                    }
                    else
                    {
                        // Native method's problem is that Circle does not fail but does nothing
                        // When we convert a circle to circular arc it gives surprising results

                        Circle circle = cloneLe as Circle;
                        if (circle != null)
                        {
                            cloneLe = CircularArc.Create1(circle.CenterPoint, circle.Radius, circle.StartDirection, circle.SweepAngle);
                        }
                    }
                }
            }

            if (extendTypeReal == ExtendType.PreserveGeometry)
            {
                return cloneLe.ExtendOrTrimBeginByParameter(-position);
            }

            return cloneLe.ExtendBeginByLineOrTrim(-cloneLe.GetDistanceFromParameter(position));
        }

        /// <summary>
        /// Mirror of TrimOrExtendBegin, except that it checks the last sub-element for a spiral.
        /// The parameter call gets the change relative to the current end: with ParameterDifference
        /// 100, position 80 gives -20 and position 120 gives 20.
        /// </summary>
        private LinearElement TrimOrExtendEnd(LinearElement element, double position, ExtendType extendType)
        {
            //SPECIAL CASE: Closed linear element : Extend/Trim should do nothing on such entites.
            LinearElement cloneLe = element;
            if (cloneLe.IsClosed)
            {
                return cloneLe;
            }

            ExtendType extendTypeReal = extendType;

            if (extendTypeReal == ExtendType.PreserveGeometry)
            {
                Spiral spiral = cloneLe as Spiral;
                if (spiral != null)
                {
                    extendTypeReal = ExtendType.Reserved;
                }
                else
                {
                    LinearComplex linearComplex = cloneLe as LinearComplex;

                    if (linearComplex != null)
                    {
                        LinearElement[] les = linearComplex.GetSubLinearElements();

                        if (les[les.Length - 1] is Spiral)
                        {
                            extendTypeReal = ExtendType.Reserved;
                        }
                    }
                    else
                    {
                        // Native method's problem is that Circle does not fail but does nothing
                        // When we convert a circle to circular arc it gives surprising results

                        Circle circle = cloneLe as Circle;
                        if (circle != null)
                        {
                            cloneLe = CircularArc.Create1(circle.CenterPoint, circle.Radius, circle.StartDirection, circle.SweepAngle);
                        }
                    }
                }
            }

            if (extendTypeReal == ExtendType.PreserveGeometry)
            {
                return cloneLe.ExtendOrTrimEndByParameter(position - cloneLe.ParameterDifference);
            }


            return cloneLe.ExtendEndByLineOrTrim(cloneLe.GetDistanceFromParameter(position) - cloneLe.Length);
        }

        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    // Created on first use, once per instance.
                    m_logger = LoggerManager.CreateLogger(typeof(LinearEntity2d).ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Numbers the leaves 1, 2, 3... depth first across nested complexes; for example, [line,
        /// [arc, spiral], line] gives 1, 2, 3, 4. Numbering starts at 1, so UserData 0 never names
        /// a numbered leaf. The complexes are rebuilt, and UserData is written on the leaves
        /// themselves.
        /// </summary>
        private void SetGeometryUserData(ref LinearElement elem)
        {
            LinearComplex complex = elem as LinearComplex;
      
            if (complex != null)
            {
                int pos = 1;
                elem = SetComplexGeometryUserData(complex, ref pos);
            }
      
            ProfileComplex pComplex = elem as ProfileComplex;
            if (pComplex != null)
            {
                int pos = 1;
                elem = SetProfileComplexGeometryUserData(pComplex, ref pos);
            }
        }
        
        private LinearElement SetComplexGeometryUserData(LinearComplex elem, ref int pos)
        {
            List<LinearElement> newElements = new List<LinearElement>();
            foreach (LinearElement linE in elem)
            {
                LinearComplex complex = linE as LinearComplex;
                if (complex != null)
                {
                    newElements.Add(SetComplexGeometryUserData(complex, ref pos));
                }
                else
                {
                    linE.UserData = pos++;
                    newElements.Add(linE);
                }
            }

            if (elem is ILinearClosed)
                return new ClosedLinearComplex(newElements.ToArray());

            return new LinearComplex(newElements.ToArray());
        }

        private ProfileElement SetProfileComplexGeometryUserData(ProfileComplex elem, ref int pos)
        {
            List<ProfileElement> newElements = new List<ProfileElement>();
            foreach (ProfileElement linE in elem)
            {
                ProfileComplex complex = linE as ProfileComplex;
                if (complex != null)
                {
                    newElements.Add(SetProfileComplexGeometryUserData(complex, ref pos));
                }
                else
                {
                    linE.UserData = pos++;
                    newElements.Add(linE);
                }
            }

            return new ProfileComplex(newElements.ToArray());
        }

        private LinearEntity2d DecodeInterval(string intervalString)
        {
            int seperatorIndex = intervalString.IndexOf(c_seperator);

            int tagOn = int.Parse(intervalString.Substring(0, seperatorIndex));
            int tagOff = int.Parse(intervalString.Substring(seperatorIndex + c_seperator.Length));

            return null;
        }


        /// <summary>
        /// A rule that provides tags takes precedence. Otherwise there is one base tag per direct
        /// sub-element, with source indices 1..n, or a single tag with index 1 for a simple
        /// element.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTagsForBase(LinearElement element)
        {
            List<GeometryTagBucket> tags = null;

            IGeometryTagProvider provider = GeometricRule as IGeometryTagProvider;
            if (provider != null)
            {
                tags = provider.GetValidGeometryTags();
            }
            else
            {
                tags = new List<GeometryTagBucket>();

                //
                // Set tags for sub-geometry
                //
                LinearComplex linearComplex = element as LinearComplex;
                if (linearComplex != null)
                {
                    LinearElement[] subElements = linearComplex.GetSubLinearElements();

                    int count = subElements.Length;
                    for (int i = 1; i <= count; ++i)
                    {
                        tags.Add(new GeometryTagBucket(i, GeometryTag.CreateBase(i)));
                    }
                }
                else
                {
                    ProfileComplex proComplex = element as ProfileComplex;
                    if (proComplex != null)
                    {
                        ProfileElement[] subElements = proComplex.GetSubProfileElements();

                        int count = subElements.Length;
                        for (int i = 1; i <= count; ++i)
                        {
                            tags.Add(new GeometryTagBucket(i, GeometryTag.CreateBase(i)));
                        }
                    }
                    else
                    {
                        tags.Add(new GeometryTagBucket(1, GeometryTag.CreateBase()));
                    }

                }
            }

            return tags;
        }

        /// <summary>
        /// No intervals: the base tags. A definition with no rule yet: null. Otherwise every
        /// interval's tags are wrapped with their entity and renumbered 1, 2, 3 across all
        /// intervals in active-list order. IntervalsCount above 0 is taken to mean a definition
        /// exists.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTagsForBaseAsCompound(LinearElement element)
        {
            List<GeometryTagBucket> tags = null;

            // in any case, trim case never enters here.

            // this is the case of a single line without intervals (they would have smashed the definition object). 
            // so there is no specific information concerning the tags descriptor.
            if (IntervalsCount == 0)
            {
                return GetValidGeometryTagsForBase(element);
            }

            // this is the case where trimming process is running, because the definition exist, but the rule doesn't yet.
            if (IntervalDefinition.Rule == null)
            {
                return tags;
            }

            // there are intervals..this is the compound processing, where the rule is available.
            tags = new List<GeometryTagBucket>();

            int cpt = 0; //Copied in GetValidGeometryTagsForInterval
            foreach (LinearEntity2d entity in Intervals)
            {
                List<GeometryTagBucket> fromSubElement = entity.GetValidGeometryTags(element);
                if (fromSubElement != null)
                {
                    foreach (GeometryTagBucket t in fromSubElement)
                    {
                        tags.Add(new GeometryTagBucket(++cpt, GeometryTag.CreateForInterval(entity, t.GeometryTag)));
                    }
                }
            }

            return tags;
        }

        /// <summary>
        /// Cuts the indexed, extended base between the projections of this geometry's ends. Each
        /// leaf is then mapped to the base tag its UserData names. A leaf with UserData 0 becomes a
        /// gap tag, and a number with no matching base tag makes the whole result null. A simple
        /// cut, or a single base tag, returns the base tags unchanged.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTagsForInterval(LinearElement element)
        {
            List<GeometryTagBucket> baseElementTags = BaseLinearEntity2d.GetValidGeometryTagsForBase(element);
            if (baseElementTags == null)
            {
                // no baseTags...this is the case that occurs during trimming process, because the compound processing doesn't intervene..
                return null;
            }

            List<GeometryTagBucket> tags = new List<GeometryTagBucket>();

            LinearElement sano = BaseIntervalExtendedGeometryWithElementsIndexed;

            double first = sano.ProjectPointOnPerpendicular(Geometry.StartPoint.Coordinates).Parameter;
            double second = sano.ProjectPointOnPerpendicular(Geometry.EndPoint.Coordinates).Parameter;

            LinearElement clean = sano.GetPartialByParameters(first, second);

            LinearComplex complexGeom = clean as LinearComplex;
            ProfileComplex profileComplexGeom = clean as ProfileComplex;

            if ((complexGeom == null && profileComplexGeom == null) || (baseElementTags.Count == 1))
            {
                // if this is not a complex, we return the tags retrieved from base element. This is the simple case, where the array contains one object.
                // OR if there is only one item in the line.
                return baseElementTags;
            }

            int cpt = 0;

            IEnumerable<LinearElement> leafElements = profileComplexGeom == null ? complexGeom.GetNestedSubLinearElements() :
                profileComplexGeom.GetNestedSubProfileElements();

            foreach (LinearElement linEl in leafElements)
            {
                if (linEl.UserData != 0)
                {
                    int indexInList = GeometryTag.GetIndexInListFromSourceIndex(baseElementTags, (int)linEl.UserData);
                    if (indexInList == -1)
                    {
                        return null;
                    }
                    tags.Add(new GeometryTagBucket(++cpt, baseElementTags[indexInList].GeometryTag));
                }
                else
                {
                    GeometryTag tag = GeometryTag.CreateGap();
                    tags.Add(new GeometryTagBucket(++cpt, tag));
                }
            }

            return tags;

        }


        internal List<GeometryTagBucket> GetValidGeometryTags(LinearElement element)
        {
            if (BaseLinearEntity2d == null)
            {
                return GetValidGeometryTagsForBaseAsCompound(element);
            }

            return GetValidGeometryTagsForInterval(element);
        }

        internal double GetIntervalStartDistance(LinearEntity2d entity)
        {
            double position = IntervalDefinitionRule.GetStartPositionForInterval(entity);

            return BaseGeometry.GetDistanceFromParameter(position);
        }

        internal double GetIntervalEndDistance(LinearEntity2d entity)
        {
            double position = IntervalDefinitionRule.GetEndPositionForInterval(entity);

            return BaseGeometry.GetDistanceFromParameter(position);
        }

        #endregion

        #region IReversibleEntity Members

        void IReversibleEntity.Reverse()
        {
            ReverseInternal();
        }

        internal bool ReverseStatus
        {
            get { return m_reverseStatus; }
            set { m_reverseStatus = value; }
        }

        /// <summary>
        /// An interval reports its base's flag, not its own.
        /// </summary>
        bool IReversibleEntity.ReverseStatus
        {
            get
            {
                if (BaseLinearEntity2d != null)
                {
                    LinearEntity2d linearEntity = BaseLinearEntity2d;
                    if (linearEntity != null)
                    {
                        return linearEntity.ReverseStatus;
                    }
                }

                return m_reverseStatus;
            }
        }

        private void ReverseIntervals()
        {
            foreach (LinearEntity2d entity in m_linearEntity2dIntervals)
            {
                entity.Reverse();
            }

            foreach (LinearEntity2d entity in m_linearEntity2dIntervalsPool)
            {
                entity.Reverse();
            }
        }

        /// <summary>
        /// Only the flag is toggled here. Every active and pooled interval is reversed as well,
        /// each toggling its own flag.
        /// </summary>
        protected virtual void ReverseInternal()
        {
            m_reverseStatus = !m_reverseStatus;

            ReverseIntervals();
        }

        internal void Reverse()
        {
            ReverseInternal();
        }
        #endregion

        internal void Dispose()
        {
            if (LinearElementProxy != null)
            {
                LinearElementProxy.Dispose();
            }
        }

        public virtual bool SupportsIntervals
        {
            // Only root entities, those without a base, accept intervals or edits.
            get { return BaseLinearEntity2d == null; }
        }

        public virtual bool IsEditable
        {
            get { return BaseLinearEntity2d == null; }
        }

        /// <summary>
        /// Plan geometry is the base extended past its ends, not the trimmed Geometry.
        /// </summary>
        public override LinearElement PlanGeometry
        {
            get { return BaseIntervalExtendedGeometry; }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (BaseGeometry == null)
            {
                report.AddLog(true, this, DebugID + " : Missing or invalid geometry.");
            }

            else
            {
                // validity of LinearEntity lies upon:
                // -> XDomain : The type of the element
                // -> SpaceRule : Single rule that is not targeted by any other rule.

                // Linked Entities : This is tested at DGN model level, we just explain this
                // get associated entities

                int ruleCount = 0;
                // Active3dRule targets are not counted; two or more other rules are an error.
                IEnumerable<IRule> allRules = AllAffectingRules;
                foreach (IRule rule in allRules)
                {
                    if (rule is Active3dRule)
                    {
                        continue;
                    }

                    ruleCount++;
                }

                if (ruleCount > 1)
                {
                    report.AddLog(true, this, DebugID + " : Element is target for more than one rule.");
                }

                else if (IntervalDefinition != null)
                {
                    // IntervalDefinitions MUST have the same base entity2d as the current entity
                    // Interval definition base entity must be the same as effective entity.
                    if (IntervalDefinition.BaseLinearEntity2d != EffectiveEntity)
                    {
                        report.AddLog(true, IntervalDefinition.BaseLinearEntity2d, DebugID + "Inconsistent IntervalDefinition's BaseLinearEntity2d.");
                    }

                    // In sorted order, each On marker is compared with the previous On, and each
                    // Off with the previous Off. Two of the same kind within
                    // TRIMMING_LENGTH_TOLERANCE in distance are reported. Negative infinity keeps
                    // the first of each kind from matching.
                    double lastOnDist = double.NegativeInfinity;
                    double lastOffDist = double.NegativeInfinity;
                    bool foundDist = false;
                    List<IntervalMarker> sortedMarkers = new List<IntervalMarker>(IntervalDefinition.Intervals);
                    sortedMarkers.Sort();
                    foreach (IntervalMarker marker in sortedMarkers)
                    {
                        double dist = BaseGeometry.GetDistanceFromParameter(marker.Position);
                        if (marker.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                        {
                            foundDist = System.Math.Abs(lastOnDist - dist) < ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE;
                            if (foundDist)
                            {
                                break;
                            }
                            lastOnDist = dist;
                        }
                        else if (marker.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                        {
                            foundDist = System.Math.Abs(lastOffDist - dist) < ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE;
                            if (foundDist)
                            {
                                break;
                            }
                            lastOffDist = dist;
                        }
                    }

                    if (foundDist)
                    {
                        report.AddLog(true, this, DebugID + " : Intervals are inconsistent.");
                    }
                }

            }
        }

        protected override ReparationStatus Repair()
        {
            // Only a missing base geometry fails; nothing else is repaired.
            if (BaseGeometry == null)
            {
                return ReparationStatus.ReparationFailure;
            }

            return ReparationStatus.None;
        }

        /// <summary>
        /// Extracts all CurveSetInfo for the element.
        /// </summary>
        public List<Tuple<CurveSetInfo, string>> GetCurveSetInfo(out bool needPersist)
        {
            needPersist = false;

            // needPersist stays false, and null is returned, unless the driving rule is a
            // BaseLinearEntity2dRule.
            var rule = DrivingRule as BaseLinearEntity2dRule;
            
            //
            // Return null if the entity is not associated with the BaseLinearEntity2dRule
            //

            if (rule != null)
                return rule.GetTargetCurveSetInfo(out needPersist);

            return null;    
        }

    }
}
