/*
 * Maintains a rule that cuts a linear entity into intervals. Begin and end interval marker
 * definitions are stored as non-mandatory references tagged by role, and the resulting
 * IntervalDefinition is stored as the rule's mandatory target. The setters, remove methods and
 * reverse methods edit those references and then call AffectGeometry. AffectGeometry turns each
 * definition into an IntervalMarker parameter on the trimmed element's base geometry through
 * BuildTrimIntervalList and GetExtendOrTrimParameter, hands the sorted list to ProcessIntervals,
 * and then attaches or drops the IntervalDefinition target to match the element. The lookup
 * helpers go from an interval to its marker tag through the IntervalDefinition, and from that tag
 * to the matching rule interest, so they rely on the IntervalDefinition being current.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Role tags 1 to 3 identify references, tag 10 identifies the target, and 1000 is used for
    /// error statuses, so the three numbering ranges stay apart within one rule.
    /// </summary>
    public sealed class IntervalDefinitionRule : EnhancedRule
    {
        /// <summary>
        /// Created on first use by the Log property and cached after that.
        /// </summary>
        private ILogger                 m_logger;
        /// <summary>
        /// Starts as an empty holder. While its ObjectReference is not a LinearEntity2d,
        /// ElementToTrim falls back to the reference stored under ReferenceTag.ElementToTrim.
        /// </summary>
        private IObjectHolder           m_elementToTrimHolder = new ObjectHolder();

        /// <summary>
        /// Accessor over the rule's non-mandatory references, each entry typed as
        /// IntervalMarkerDefinitionRuleInterest. Enumerating it yields every stored interest, with
        /// begin and end roles mixed, and each Add overload stages either a fresh definition or an
        /// existing interest for Create.
        /// </summary>
        private class MyRuleReferenceListFactory : NotMandatoryReferencesAccessor<IntervalMarkerDefinitionRuleInterest>
        {
            /// <summary>
            /// Pending definition staged by Add(uint, IntervalMarkerDefinition). Create reads it to
            /// build a new interest.
            /// </summary>
            private IntervalMarkerDefinition            m_info;
            /// <summary>
            /// Pending existing interest staged by Add(IntervalMarkerDefinitionRuleInterest). When
            /// it is set, Create reuses it instead of building a new one.
            /// </summary>
            private IntervalMarkerDefinitionRuleInterest    m_interest;
            public MyRuleReferenceListFactory(IntervalDefinitionRule r)
                : base(r)
            {
            }
            /// <summary>
            /// Returns either the staged existing interest or a new interest built from the staged
            /// definition, and binds it to this rule with SetRule in both cases.
            /// </summary>
            protected override IntervalMarkerDefinitionRuleInterest Create()
            {
                try
                {
                    // A null m_interest means the last Add call staged a definition, so a new
                    // interest is built from m_info.
                    if (null == m_interest)
                    {
                        var newInterest = new IntervalMarkerDefinitionRuleInterest(m_info);
                        newInterest.SetRule(m_rule);
                        return newInterest;
                    }
                    else
                    {
                        m_interest.SetRule(m_rule);
                        return m_interest;
                    }
                }
                finally
                {
                    // Both staged fields are cleared even if construction throws, so a later
                    // Create never picks up data from an earlier Add.
                    m_interest = null;
                    m_info = null;
                }
            }
            /// <summary>
            /// The tag argument is the role (begin or end), not the interval tag carried inside the
            /// definition.
            /// </summary>
            public void Add(uint tag, IntervalMarkerDefinition trimInfo)
            {
                m_info = trimInfo;
                m_interest = null;
                // Only the definition's Entity is given to AddNew; the rest of the definition
                // reaches the new entry through m_info in Create.
                AddNew(tag, trimInfo.Entity);
            }
            /// <summary>
            /// Re-registers an interest that already exists, keeping its own Tag as the role and
            /// its ReferencedObject as the referenced entity.
            /// </summary>
            public void Add(IntervalMarkerDefinitionRuleInterest interest)
            {
                m_interest = interest;
                m_info = null;
                AddNew((uint)interest.Tag, interest.ReferencedObject);
            }
        }
        /// <summary>
        /// Each read builds a new accessor bound to this rule. Staged state therefore lives only
        /// for the single Add call made on that instance, and enumeration reflects the references
        /// held at that moment.
        /// </summary>
        private MyRuleReferenceListFactory RuleReferenceList
        {
            get
            {
                return new MyRuleReferenceListFactory(this);
            }
        }

        /// <summary>
        /// Roles a reference can play. ElementToTrim is the entity being cut, and the other two
        /// mark the begin and end of intervals.
        /// </summary>
        internal enum ReferenceTag
        {
            ElementToTrim = 1,
            BegTrimElement = 2,
            EndTrimElement = 3
        }

        /// <summary>
        /// Tag under which the produced IntervalDefinition is held as the mandatory target.
        /// </summary>
        internal enum TargetTag
        {
            IntervalDefinition = 10,
        }

        /// <summary>
        /// Parameterless constructor reached only through Create, which returns a rule with no
        /// model, target or references.
        /// </summary>
        private IntervalDefinitionRule()
            : base()
        {
        }

        internal static IntervalDefinitionRule Create()
        {
            return new IntervalDefinitionRule();
        }

        /// <summary>
        /// Wraps an existing IntervalDefinition without registering any marker definitions.
        /// </summary>
        internal IntervalDefinitionRule(CivilModel civilModel, IntervalDefinition intervalDefinition)
            : base(civilModel)
        {
            AddMandatoryTargetEntity(((uint)TargetTag.IntervalDefinition), intervalDefinition);
        }

        /// <summary>
        /// Begin then end markers are registered with geometry processing turned off, so
        /// AffectGeometry does not run before the IntervalDefinition target is attached on the
        /// following line. A definition whose Method is None is removed rather than added.
        /// </summary>
        internal IntervalDefinitionRule(CivilModel civilModel, IntervalMarkerDefinition startTrimInfo,
            IntervalMarkerDefinition endTrimInfo,
            IntervalDefinition intervalDefinition)
            : base(civilModel)
        {
            SetBeginIntervalMarker(startTrimInfo, false);
            SetEndIntervalMarker(endTrimInfo, false);
            AddMandatoryTargetEntity(((uint)TargetTag.IntervalDefinition), intervalDefinition);
        }

        /// <summary>
        /// The entity whose base geometry is split into intervals. An object placed in
        /// ElementToTrimHolder takes precedence over the stored reference.
        /// </summary>
        internal LinearEntity2d ElementToTrim
        {
            get
            {
                var entity = m_elementToTrimHolder.ObjectReference as LinearEntity2d;
                if (null != entity)
                    return entity;
                else
                    return GetReferenceEntity<LinearEntity2d>(((uint)ReferenceTag.ElementToTrim));
            }
        }

        /// <summary>
        /// Null until AffectGeometry has attached the element's interval definition, or after it
        /// has removed it because the element no longer has one.
        /// </summary>
        internal IntervalDefinition IntervalDefinition
        {
            get { return GetTargetEntity<IntervalDefinition>(((int)TargetTag.IntervalDefinition)); }
        }

        /// <summary>
        /// Lazily re-read on each enumeration, so it reflects begin references added or removed
        /// since the previous pass.
        /// </summary>
        internal System.Collections.Generic.IEnumerable<IntervalMarkerDefinition> BeginIntervalMarkerDefinition
        {
            get
            {
                return GetIntervalMarkerDefinition(((uint)ReferenceTag.BegTrimElement));
            }
        }

        internal System.Collections.Generic.IEnumerable<IntervalMarkerDefinition> EndIntervalMarkerDefinition
        {
            get
            {
                return GetIntervalMarkerDefinition(((uint)ReferenceTag.EndTrimElement));
            }
        }

        /// <summary>
        /// Returns the first begin-role interest whose Entity matches the given entity, or null.
        /// Null entries are skipped.
        /// </summary>
        internal IntervalMarkerDefinitionRuleInterest GetStartIntervalMarkerDefinitionRuleInterest(Entity entity)
        {
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in GetReferenceIntervalMarkerDefinitionRuleInterests(((uint)ReferenceTag.BegTrimElement)))
            {
                if (iMRI != null)
                {
                    if (iMRI.Entity == entity)
                        return iMRI;
                }
            }
            return null;
        }

        internal IntervalMarkerDefinitionRuleInterest GetEndIntervalMarkerDefinitionRuleInterest(Entity entity)
        {
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in GetReferenceIntervalMarkerDefinitionRuleInterests(((uint)ReferenceTag.EndTrimElement)))
            {
                if (iMRI != null)
                {
                    if (iMRI.Entity == entity)
                        return iMRI;
                }
            }
            return null;
        }

        /// <summary>
        /// Obtaint the interval on end the entity point are used as bounding
        /// </summary>
        /// <param name="entity">Entity point</param>
        /// <returns>Interval</returns>
        public LinearEntity2d GetIntervalForEntityStartPoint(LinearEntity2d entity)
        {
            // Only begin or end markers defined ByElementStartPoint on this exact entity are
            // considered.
            return GetIntervalForEntityPoint(entity, IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint);
        }

        /// <summary>
        /// Obtaint the interval on end the entity point are used as bounding
        /// </summary>
        /// <param name="entity">Entity point</param>
        /// <returns>Interval</returns>
        public LinearEntity2d GetIntervalForEntityEndPoint(LinearEntity2d entity)
        {
            // Only begin or end markers defined ByElementEndPoint on this exact entity are
            // considered.
            return GetIntervalForEntityPoint(entity, IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint);
        }

        /// <summary>
        /// Lazily creates a logger named after the runtime type of this rule and caches it in
        /// m_logger.
        /// </summary>
        private ILogger Log
        {
            get
            {
                if (null == m_logger)
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());

                return m_logger;
            }
        }

        /// <summary>
        /// Next available TagId
        /// </summary>
        internal int NextAvailableTagId
        {
            // Example: interests with IntervalTag 1, 4 and 2 give 5. With no interests, or only
            // negative tags, the result is 1 because the running maximum starts at 0.
            get
            {
                // We search for max interval tag used, then we increment
                int ret = 0;
                // Both begin and end interests are scanned, so begin and end markers draw from a
                // single tag space.
                foreach (IntervalMarkerDefinitionRuleInterest iMRI in RuleReferenceList)                    
                    ret = Math.Max(ret, iMRI.IntervalTag);
                ret++;
                return ret;  
            }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Each failed check adds a log entry flagged true to the integrity report.
            if (null == IntervalDefinition)
                report.AddLog(true, this, " : Missing IntervalDefinition.");
            if (null == EndIntervalMarkerDefinition)
                report.AddLog(true, this, " : Missing EndIntervalMarkerDefinition.");
            if (null == BeginIntervalMarkerDefinition)
                report.AddLog(true, this, " : Missing BeginIntervalMarkerDefinition.");
        }

        internal void SetBeginIntervalMarker(IntervalMarkerDefinition trimInfo)
        {
            SetBeginIntervalMarker(trimInfo, true);
        }

        /// <summary>
        /// A Method of None removes the begin references for trimInfo.Entity, and that path never
        /// reprocesses geometry. Any other method adds a new begin reference and reprocesses only
        /// when updateGeometry is true.
        /// </summary>
        internal void SetBeginIntervalMarker(IntervalMarkerDefinition trimInfo, bool updateGeometry)
        {
            if (trimInfo.Method == IntervalMarkerDefinition.ExtendOrTrimMethod.None)
            {
                RemoveReferenceIntervalMarkerDefinitionRuleInterests((uint)ReferenceTag.BegTrimElement, trimInfo.Entity);
            }
            else
            {
                AddIntervalMarkerDefinitionRuleInterests((int)ReferenceTag.BegTrimElement, trimInfo);
                if (updateGeometry)
                    AffectGeometry(true);
            }
        }

        internal void SetEndIntervalMarker(IntervalMarkerDefinition trimInfo)
        {
            SetEndIntervalMarker(trimInfo, true);
        }

        /// <summary>
        /// Only changes the role tag of the interest. The caller must run AffectGeometry for the
        /// change to reach the intervals.
        /// </summary>
        internal void SetIntervalMarkerDefinitionRuleInterestAsBegin(IntervalMarkerDefinitionRuleInterest existingRuleInterest)
        {
            existingRuleInterest.SetTag((int)ReferenceTag.BegTrimElement);
        }

        /// <summary>
        /// Counterpart of the begin variant. It changes the role tag only and does not reprocess
        /// geometry.
        /// </summary>
        internal void SetIntervalMarkerDefinitionRuleInterestAsEnd(IntervalMarkerDefinitionRuleInterest existingRuleInterest)
        {
            existingRuleInterest.SetTag((int)ReferenceTag.EndTrimElement);
        }

        /// <summary>
        /// Mirrors SetBeginIntervalMarker for the end role: None removes the end references for the
        /// entity, and any other method adds one and optionally reprocesses.
        /// </summary>
        internal void SetEndIntervalMarker(IntervalMarkerDefinition trimInfo, bool updateGeometry)
        {
            if (trimInfo.Method == IntervalMarkerDefinition.ExtendOrTrimMethod.None)
            {
                RemoveReferenceIntervalMarkerDefinitionRuleInterests((uint)ReferenceTag.EndTrimElement, trimInfo.Entity);
            }
            else
            {
                AddIntervalMarkerDefinitionRuleInterests((int)ReferenceTag.EndTrimElement, trimInfo);
                if (updateGeometry)
                    AffectGeometry(true);
            }
        }

        /// <summary>
        /// Registers the definition under the given role through a fresh accessor. A definition
        /// with no Entity raises an exception instead of being stored.
        /// </summary>
        private void AddIntervalMarkerDefinitionRuleInterests(int tag, IntervalMarkerDefinition trimInfo)
        {
            if (trimInfo.Entity != null)
            {
                RuleReferenceList.Add((uint)tag, trimInfo);
            }
            else
            {
                throw new Exception("The entity has no modification signature.");
            }
        }

        internal void AddExistingIntervalMarkerDefinitionRuleInterest(IntervalMarkerDefinitionRuleInterest interest)
        {
            RuleReferenceList.Add(interest);
        }

        /// <summary>
        /// Yields the definition behind each interest of the given role, in accessor order,
        /// evaluated lazily.
        /// </summary>
        private IEnumerable<IntervalMarkerDefinition> GetIntervalMarkerDefinition(uint tag)
        {
            IEnumerable<RuleInterest> myList = GetReferenceIntervalMarkerDefinitionRuleInterests(tag);
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in myList)
            {
                yield return iMRI.GetIntervalMarkerDefinition();
            }
        }

        /// <summary>
        /// Filters all interests by role tag (1 for begin, 3 for end). IntervalTag plays no part
        /// here.
        /// </summary>
        private IEnumerable<RuleInterest> GetReferenceIntervalMarkerDefinitionRuleInterests(uint tag)
        {
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in RuleReferenceList)
            {
                if (iMRI.Tag == tag)
                {
                    yield return iMRI;
                }
            }
        }

        /// <summary>
        /// Yields every interest regardless of role. Callers such as ReverseIntervalMarkers use it
        /// to act on all markers at once.
        /// </summary>
        internal IEnumerable<IntervalMarkerDefinitionRuleInterest> GetReferenceIntervalMarkerDefinitionRuleInterests()
        {
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in RuleReferenceList)
            {
                yield return iMRI;
            }
        }

        /// <summary>
        /// Removes every interest of the given role whose Entity matches. Several interests sharing
        /// one entity all go at once.
        /// </summary>
        private void RemoveReferenceIntervalMarkerDefinitionRuleInterests(uint tag, Entity entity)
        {
            IEnumerable<RuleInterest> myList = GetReferenceIntervalMarkerDefinitionRuleInterests(tag);
            
            // Matches are gathered first, so the lazily enumerated reference list is not modified
            // while it is being walked.
            List<IntervalMarkerDefinitionRuleInterest> trashList = new List<IntervalMarkerDefinitionRuleInterest>();
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in myList)
            {
                if (entity == iMRI.Entity)
                    trashList.Add(iMRI);
            }
            
            // Each matched interest is also detached from the rule with SetRule(null) after its
            // reference is removed.
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in trashList)
            {
                RemoveReferenceEntity(tag, iMRI.GetIntervalMarkerDefinition().Entity);
                // It seems the remove doesn't do well its job
                iMRI.SetRule(null);
            }
        }

        /// <summary>
        /// Removes by entity, not by interval tag, so every begin marker defined on that entity is
        /// dropped.
        /// </summary>
        internal void RemoveBeginReferenceIntervalMarkerDefinitionRuleInterests(Entity entity)
        {
            RemoveReferenceIntervalMarkerDefinitionRuleInterests((uint)ReferenceTag.BegTrimElement, entity);
        }

        /// <summary>
        /// Removes by entity, not by interval tag, so every end marker defined on that entity is
        /// dropped.
        /// </summary>
        internal void RemoveEndReferenceIntervalMarkerDefinitionRuleInterests(Entity entity)
        {
            RemoveReferenceIntervalMarkerDefinitionRuleInterests((uint)ReferenceTag.EndTrimElement, entity);
        }

        /// <summary>
        /// Returns None when no begin interest is linked to the interval's start marker.
        /// </summary>
        internal IntervalMarkerDefinition.ExtendOrTrimMethod GetStartExtendOrTrimMethodForLinearEntity(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarkerDefinitionRuleInterest iMRI = GetStartIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            if (null != iMRI)
                return iMRI.ExtendOrTrimMethod.Value;
            else
                return IntervalMarkerDefinition.ExtendOrTrimMethod.None;
        }

        /// <summary>
        /// Returns the point only when the start marker is defined ByPoint; for any other method
        /// the result is null.
        /// </summary>
        internal PointEntity2d GetStartPointEntity2dForInterval(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarkerDefinitionRuleInterest iMRI = GetStartIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            if (iMRI != null && iMRI.ExtendOrTrimMethod.Value == IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint)
                return iMRI.Entity as PointEntity2d;
            else
                return null;
        }

        /// <summary>
        /// Accepts only BySignedStartDistance, unlike the end-side counterpart, which accepts both
        /// signed distance methods.
        /// </summary>
        internal SignedDistanceParameter GetStartDistanceParameterForInterval(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarkerDefinitionRuleInterest iMRI = GetStartIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            if (iMRI != null && iMRI.ExtendOrTrimMethod.Value == IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance)
                return iMRI.Entity as SignedDistanceParameter;
            else
                return null;
        }

        /// <summary>
        /// Getter of the StartIntervalMarker for the interval
        /// </summary>
        /// <param name="intervalLinearEntity"></param>
        /// <returns>The StartInterval Marker or null</returns>
        private IntervalMarker GetStartIntervalMarker(LinearEntity2d intervalLinearEntity)
        {
            // Getter by index
            int index = ElementToTrim.GetIndexOfInterval(intervalLinearEntity);
            // GetIndexOfInterval returns -1 for an interval that ElementToTrim does not hold, and
            // in that case no marker is looked up.
            if (-1 != index)
                return IntervalDefinition.GetStartIntervalMarkerByIndex(index);
            else
                return null;
        }

        /// <summary>
        /// Looks up the marker by the interval's TagOn instead of by its index, so it does not
        /// depend on the interval's position in ElementToTrim.
        /// </summary>
        private IntervalMarker GetStartIntervalMarkerStrict(LinearEntity2d intervalLinearEntity)
        {
            return IntervalDefinition.GetBeginIntervalMarkerByTag(intervalLinearEntity.TagOn);
        }

        /// <summary>
        /// Returns 0.0 when no begin marker carries the interval's TagOn, which cannot be told
        /// apart from a marker that is really at 0.0.
        /// </summary>
        internal double GetStartPositionForInterval(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarker temp = GetStartIntervalMarkerStrict(intervalLinearEntity);
            if (null != temp)
                return temp.Position;
            else
                return 0.0;
        }

        /// <summary>
        /// Returns 0 when the interval has no start marker.
        /// </summary>
        internal int GetStartIntervalMarkerTag(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarker temp = GetStartIntervalMarker(intervalLinearEntity);
            if (null != temp)
                return temp.MarkerTag;
            else
                return 0;
        }

        /// <summary>
        /// Links an interval to its begin interest by two steps: interval index to start marker tag
        /// through the IntervalDefinition, then that tag to the first begin interest with the same
        /// IntervalTag.
        /// </summary>
        internal IntervalMarkerDefinitionRuleInterest GetStartIntervalMarkerDefinitionRuleInterestForInterval(LinearEntity2d intervalLinearEntity)
        {
            // A missing marker yields tag 0, which then matches only an interest whose IntervalTag
            // is 0.
            int tag = GetStartIntervalMarkerTag(intervalLinearEntity);
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in GetReferenceIntervalMarkerDefinitionRuleInterests(((uint)ReferenceTag.BegTrimElement)))
            {
                if (iMRI.IntervalTag == tag)
                {
                    return iMRI;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns None when no end interest is linked to the interval's end marker.
        /// </summary>
        internal IntervalMarkerDefinition.ExtendOrTrimMethod GetEndExtendOrTrimMethodForInterval(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarkerDefinitionRuleInterest iMRI = GetEndIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            if (null != iMRI)
                return iMRI.ExtendOrTrimMethod.Value;
            else
                return IntervalMarkerDefinition.ExtendOrTrimMethod.None;
        }

        /// <summary>
        /// Returns whatever entity defines the start marker, whatever its method.
        /// </summary>
        internal Entity GetStartEntityForInterval(LinearEntity2d intervalLinearEntity)
        {
            var iMRI = GetStartIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            if (iMRI != null)
            {
                return iMRI.Entity;
            }
            else
            {
                return null;
            }
        }

        internal Entity GetEndEntityForInterval(LinearEntity2d intervalLinearEntity)
        {
            var iMRI = GetEndIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            if (iMRI != null)
            {
                return iMRI.Entity;
            }
            return null;
        }

        /// <summary>
        /// Returns the point only when the end marker is defined ByPoint.
        /// </summary>
        internal PointEntity2d GetEndPointEntity2dForInterval(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarkerDefinitionRuleInterest iMRI = GetEndIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            if (iMRI != null && iMRI.ExtendOrTrimMethod.Value == IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint)
                return iMRI.Entity as PointEntity2d;
            else
                return null;
        }

        /// <summary>
        /// Accepts either signed distance method, because an end marker may measure from the start
        /// or from the end of the element.
        /// </summary>
        internal SignedDistanceParameter GetEndDistanceParameterForSubLinearEntity(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarkerDefinitionRuleInterest iMRI = GetEndIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);

            if (iMRI != null && (iMRI.ExtendOrTrimMethod.Value == IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance
                || iMRI.ExtendOrTrimMethod.Value == IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance))
                return iMRI.Entity as SignedDistanceParameter;
            else
                return null;
        }

        /// <summary>
        /// Returns the bounding element only for the ByElementStartPoint and ByElementEndPoint
        /// methods; otherwise it returns null.
        /// </summary>
        internal LinearEntity2d GetStartLinearEntity2dForInterval(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarkerDefinitionRuleInterest iMRI = GetStartIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);

            if (iMRI != null)
            {
                IntervalMarkerDefinition.ExtendOrTrimMethod method = iMRI.ExtendOrTrimMethod.Value;
                if (method == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint || method == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint)
                    return iMRI.Entity as LinearEntity2d;
            }
            return null;
        }

        /// <summary>
        /// End-side mirror of GetStartLinearEntity2dForInterval, with the same method filter.
        /// </summary>
        internal LinearEntity2d GetEndLinearEntity2dForInterval(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarkerDefinitionRuleInterest iMRI = GetEndIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);

            if (iMRI != null)
            {
                IntervalMarkerDefinition.ExtendOrTrimMethod method = iMRI.ExtendOrTrimMethod.Value;
                if (method == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint || method == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint)
                    return iMRI.Entity as LinearEntity2d;
            }
            return null;
        }

        /// <summary>
        /// Getter of the EndIntervalMarker for the interval
        /// </summary>
        /// <param name="intervalLinearEntity"></param>
        /// <returns>The EndInterval Marker or null</returns>
        private IntervalMarker GetEndIntervalMarker(LinearEntity2d intervalLinearEntity)
        {
            // Getter by index
            int index = ElementToTrim.GetIndexOfInterval(intervalLinearEntity);
            // An interval not found in ElementToTrim gives -1, and the method then returns null
            // instead of indexing the IntervalDefinition.
            if (-1 != index)
                return IntervalDefinition.GetEndIntervalMarkerByIndex(index);
            else
                return null;
        }

        /// <summary>
        /// Keyed on the interval's TagOff, so it is independent of the interval's index.
        /// </summary>
        private IntervalMarker GetEndIntervalMarkerStrict(LinearEntity2d intervalLinearEntity)
        {
            return IntervalDefinition.GetEndIntervalMarkerByTag(intervalLinearEntity.TagOff);
        }

        /// <summary>
        /// Returns 0.0 when no end marker carries the interval's TagOff.
        /// </summary>
        internal double GetEndPositionForInterval(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarker temp = GetEndIntervalMarkerStrict(intervalLinearEntity);
            if (null != temp)
                return temp.Position;
            else
                return 0.0;
        }

        /// <summary>
        /// Returns 0 when the interval has no end marker.
        /// </summary>
        internal int GetEndIntervalMarkerTag(LinearEntity2d intervalLinearEntity)
        {
            IntervalMarker temp = GetEndIntervalMarker(intervalLinearEntity);
            if (null != temp)
                return temp.MarkerTag;
            else
                return 0;
        }
        
        /// <summary>
        /// Public entry point. It passes fromEnd false so that a shared marker on the previous
        /// interval is kept in step.
        /// </summary>
        internal void SetIntervalStartEntity(LinearEntity2d intervalLinearEntity, Entity entity)
        {
            SetIntervalStartEntity(intervalLinearEntity, entity, false);
        }

        /// <summary>
        /// Sets, replaces or clears the entity bounding the start of one interval. fromEnd is true
        /// only when SetIntervalEndEntity calls in, which stops the two methods from calling each
        /// other back and forth.
        /// </summary>
        private void SetIntervalStartEntity(LinearEntity2d intervalLinearEntity, Entity entity, bool fromEnd)
        {
            IntervalMarkerDefinitionRuleInterest imdRI = GetStartIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            // A null entity clears the start bound; any other entity sets it.
            if (null != entity)
            {
                // An existing interest is updated in place. A point bound becomes ByPoint, and any
                // other entity is treated as a start-based signed distance.
                if (imdRI != null)
                {
                    if (entity is PointEntity2d)
                        imdRI.ExtendOrTrimMethod.Value = IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
                    else
                        imdRI.ExtendOrTrimMethod.Value = IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance;

                    imdRI.Entity = entity;
                }
                else
                {
                    // With no existing interest, a new definition is built on ElementToTrim with
                    // the interval's current start marker tag, so it links back to this interval
                    // once processed.
                    int tagOn = GetStartIntervalMarkerTag(intervalLinearEntity);
                    // The true argument goes with the BySignedStartDistance choice made on the
                    // update path.
                    IntervalMarkerDefinition info = entity is PointEntity2d ?
                        new IntervalMarkerDefinition(ElementToTrim, entity as PointEntity2d, tagOn) :
                        new IntervalMarkerDefinition(ElementToTrim, entity as SignedDistanceParameter, true, tagOn);
                    AddIntervalMarkerDefinitionRuleInterests((int)ReferenceTag.BegTrimElement, info);
                }
            }
            else
            {
                // Removal is by the interest's entity, so other begin interests on the same entity
                // are removed too.
                if (imdRI != null)
                {
                    RemoveReferenceIntervalMarkerDefinitionRuleInterests((uint)ReferenceTag.BegTrimElement, imdRI.Entity);
                }
            }
            // AffectGeometry must run exactly once per edit. It is skipped here only when the
            // neighbour call below takes it over.
            bool trigerGeometry = true;

            // The tags are read from the IntervalDefinition, which does not change until
            // AffectGeometry runs, so they still describe the intervals as they were before this
            // edit.
            if (!fromEnd)
            {
                // End points of the pair of intervals before and after this intervalLinearEntity must be synchronised
                int startTagval = GetStartIntervalMarkerTag(intervalLinearEntity);

                int ind = ElementToTrim.GetIndexOfInterval(intervalLinearEntity);
                // The first interval (index 0) and an interval not found (index -1) have no
                // previous interval to synchronise.
                if (ind - 1 >= 0)
                {
                    LinearEntity2d prevEntity = ElementToTrim.GetIntervalAt(ind - 1);
                    int endTagVal = GetEndIntervalMarkerTag(prevEntity);
                    // Equal tags mean the previous interval's end and this interval's start are
                    // the same marker. Example: interval 1 starting on tag 4 and interval 0 ending
                    // on tag 4 both receive the new entity.
                    if (startTagval == endTagVal)
                    {
                        // fromStart true keeps the end setter from calling back into this method,
                        // and that call then runs AffectGeometry itself.
                        this.SetIntervalEndEntity(prevEntity, entity, false, true);
                        trigerGeometry = false;
                    }
                }
            }

            if (trigerGeometry == true)
            {
                AffectGeometry(true);
            }
        }

        /// <summary>
        /// Public entry point. It passes fromStart false so that a shared marker on the next
        /// interval is kept in step.
        /// </summary>
        internal void SetIntervalEndEntity(LinearEntity2d intervalLinearEntity, Entity entity, bool refIsEndElement)
        {
            SetIntervalEndEntity(intervalLinearEntity, entity, refIsEndElement, false);
        }

        /// <summary>
        /// refIsEndElement picks the signed distance method for non-point entities: true gives
        /// BySignedEndDistance and false gives BySignedStartDistance.
        /// </summary>
        private void SetIntervalEndEntity(LinearEntity2d intervalLinearEntity, Entity entity, bool refIsEndElement, bool fromStart)
        {
            IntervalMarkerDefinitionRuleInterest imdRI = GetEndIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            // A null entity clears the end bound; any other entity sets it.
            if (null != entity)
            {
                if (imdRI != null)
                {
                    // Point entities always become ByPoint, whatever refIsEndElement says.
                    if (entity is PointEntity2d)
                        imdRI.ExtendOrTrimMethod.Value = IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint;
                    else if (refIsEndElement == true)
                        imdRI.ExtendOrTrimMethod.Value = IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance;
                    else
                        imdRI.ExtendOrTrimMethod.Value = IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance;
                    imdRI.Entity = entity;
                }
                else
                {
                    // A new definition takes the interval's current end marker tag, so it links
                    // back to this interval after processing.
                    int tagOff = GetEndIntervalMarkerTag(intervalLinearEntity);
                    // The boolean passed is the inverse of refIsEndElement, which matches the
                    // method the update path would choose.
                    IntervalMarkerDefinition info = entity is PointEntity2d ?
                    new IntervalMarkerDefinition(ElementToTrim, entity as PointEntity2d, tagOff) :
                    new IntervalMarkerDefinition(ElementToTrim, entity as SignedDistanceParameter, (refIsEndElement == false), tagOff);

                    AddIntervalMarkerDefinitionRuleInterests((int)ReferenceTag.EndTrimElement, info);
                }
            }
            else
            {
                if (imdRI != null)
                {
                    RemoveReferenceIntervalMarkerDefinitionRuleInterests((uint)ReferenceTag.EndTrimElement, imdRI.Entity);
                }
            }

            // As on the start side, geometry is reprocessed here unless the neighbour call takes
            // it over.
            bool trigerGeometry = true;

            if (!fromStart)
            {
                // Start points of the pair of intervals before and after this intervalLinearEntity must be synchronised
                int endTagVal = GetEndIntervalMarkerTag(intervalLinearEntity);
                
                int ind = ElementToTrim.GetIndexOfInterval(intervalLinearEntity);
                // An interval with a following one in ElementToTrim is checked for a shared marker
                // with that next interval.
                if (ElementToTrim.IntervalsCount > (ind) + 1)
                {
                    LinearEntity2d nextEntity = ElementToTrim.GetIntervalAt(ind + 1);
                    int startTagval = GetStartIntervalMarkerTag(nextEntity);
                    // A shared tag means the next interval starts where this one ends, so the same
                    // entity is applied there.
                    if (endTagVal == startTagval)
                    {
                        // fromEnd true keeps the start setter from calling back, and it runs
                        // AffectGeometry for both edits.
                        this.SetIntervalStartEntity(nextEntity, entity, true);
                        trigerGeometry = false;
                    }
                }
            }

            if (trigerGeometry == true)
            {
                AffectGeometry(true);
            }
        }

        /// <summary>
        /// Swaps the roles of one interval's begin and end interests, so the former start bound now
        /// closes the interval and the former end bound opens it. Either side may be absent, in
        /// which case only the other side changes role.
        /// </summary>
        internal void SwitchIntervalMarkers(LinearEntity2d intervalLinearEntity)
        {
            var firstRuleInterestEnd = GetStartIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            var firstRuleInterestBegin = GetEndIntervalMarkerDefinitionRuleInterestForInterval(intervalLinearEntity);
            // Both interests are looked up before either tag changes, because each lookup filters
            // by role.
            if (null != firstRuleInterestEnd)
                firstRuleInterestEnd.SetTag((int)ReferenceTag.EndTrimElement);
            if (null != firstRuleInterestBegin)
                firstRuleInterestBegin.SetTag((int)ReferenceTag.BegTrimElement);

            AffectGeometry(true);
        }

        /// <summary>
        /// Flips every begin interest in the given set to end and every end interest to begin.
        /// Other tags are left untouched. Geometry is reprocessed once, after all the flips.
        /// </summary>
        internal void ReverseIntervalMarkers(System.Collections.Generic.IEnumerable<IntervalMarkerDefinitionRuleInterest> interests)
        {
            foreach (var iMDRI in interests)
            {
                if (iMDRI.Tag == (uint)ReferenceTag.EndTrimElement)
                {
                    iMDRI.SetTag((int)ReferenceTag.BegTrimElement);
                }
                else if (iMDRI.Tag == (uint)ReferenceTag.BegTrimElement)
                {
                    iMDRI.SetTag((int)ReferenceTag.EndTrimElement);
                }
            }

            AffectGeometry(true);
        }

        /// <summary>
        /// Same two-step lookup as the start side, using the end marker tag and end-role interests.
        /// </summary>
        internal IntervalMarkerDefinitionRuleInterest GetEndIntervalMarkerDefinitionRuleInterestForInterval(LinearEntity2d intervalLinearEntity)
        {
            int tag = GetEndIntervalMarkerTag(intervalLinearEntity);
            foreach (IntervalMarkerDefinitionRuleInterest iMRI in GetReferenceIntervalMarkerDefinitionRuleInterests(((uint)ReferenceTag.EndTrimElement)))
            {
                if (iMRI.IntervalTag == tag)
                {
                    return iMRI;
                }
            }
            return null;
        }

        /// <summary>
        /// Converts every active begin and end definition into an IntervalMarker holding a
        /// parameter along the base geometry. Begin markers default to On and end markers to Off.
        /// The list is sorted before being returned.
        /// </summary>
        private List<IntervalMarker> BuildTrimIntervalList()
        {
            // The base geometry's endpoints act as fallback positions when a definition does not
            // move them.
            LinearElement baseElement = this.ElementToTrim.BaseGeometry;
            DPoint3d startPoint = baseElement.StartPoint.Coordinates;
            DPoint3d endPoint = baseElement.EndPoint.Coordinates;
            
            List<IntervalMarker> list = new List<IntervalMarker>();
            // startPoint is shared across iterations, and only ByPoint and the element methods
            // overwrite it. The distance methods do not read it.
            foreach (IntervalMarkerDefinition BIIMD in BeginIntervalMarkerDefinition)
            {
                LinearEntity2d linEnt = BIIMD.Entity as LinearEntity2d;
                // Element-based methods need the entity to be a LinearEntity2d. Other methods only
                // need a non-null entity. Definitions that fail these tests are skipped.
                if (BIIMD.Entity != null && (linEnt != null ||
                                             (BIIMD.Method != IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint &&
                                              BIIMD.Method != IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint)))
                {
                    // On opens an interval at this marker. The element methods can flip it to Off
                    // depending on GetExtendOrTrimDirection.
                    RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType markerType = RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.On;
                    // NaN marks that no distance applies, which sends the parameter calculation
                    // down the projection path.
                    double distance = double.NaN;
                    // A begin definition with method None produces no marker at all.
                    switch (BIIMD.Method)
                    {
                        case IntervalMarkerDefinition.ExtendOrTrimMethod.None:
                            continue;
                        case IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance:
                            distance = (BIIMD.Entity as SignedDistanceParameter).Distance;
                            break;
                        case IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance:
                            distance = ((BIIMD.Entity as SignedDistanceParameter).Distance + baseElement.Length);
                            break;
                        case IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint:
                            startPoint = (BIIMD.Entity as PointEntity2d).Coordinates;
                            break;
                        // From the element's start point, a true direction turns the begin marker
                        // into Off. From its end point, the flip happens on false instead.
                        case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint:
                            if (BIIMD.GetExtendOrTrimDirection())
                                markerType = RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.Off;
                            startPoint = linEnt.BaseGeometry.StartPoint.Coordinates;
                            break;
                        case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint:
                            if (BIIMD.GetExtendOrTrimDirection() == false)
                                markerType = RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.Off;
                            startPoint = linEnt.BaseGeometry.EndPoint.Coordinates;
                            break;
                    }
                    // Default parameter is the element's start. It stays there when a bounding
                    // linear entity is not in the Valid state.
                    double trimParameter = baseElement.StartPoint.Parameter;
                    if (null != linEnt)
                    {
                        // Only a Valid bounding element is projected onto the base geometry.
                        if (linEnt.State == State.Valid)
                        {
                            trimParameter = GetExtendOrTrimParameter(
                                baseElement,
                                startPoint,
                                true,
                                BIIMD.ExtensionType);
                        }
                    }
                    else
                    {
                        // Example: BySignedEndDistance with Distance -5 on an element 100 long
                        // gives 95, then GetPointAtDistanceOffset(95, 0) supplies the parameter.
                        if (!Double.IsNaN(distance))
                        {
                            LinearPoint pt = baseElement.GetPointAtDistanceOffset(distance, 0.0);
                            // DistanceOnExtension is added so that a distance beyond either end
                            // still yields a parameter outside the element's range.
                            trimParameter = pt.Parameter + pt.DistanceOnExtension;
                        }
                        else
                        {
                            trimParameter = GetExtendOrTrimParameter(
                                baseElement,
                                startPoint,
                                true,
                                BIIMD.ExtensionType);
                        }
                    }
                    // The marker carries the definition's IntervalTag, which is how lookups later
                    // tie intervals back to their rule interests.
                    IntervalMarker newIntervalMarker = new IntervalMarker(trimParameter, markerType, BIIMD.IntervalTag, BIIMD.ExtensionType);
                    list.Add(newIntervalMarker);
                }
            }
            
            // Same conversion for end definitions. Unlike the begin loop, there is no guard on the
            // entity before the switch.
            foreach (IntervalMarkerDefinition EIIMD in EndIntervalMarkerDefinition)
            {
                LinearEntity2d linEnt = EIIMD.Entity as LinearEntity2d;
                // Off closes an interval. The element methods can flip it to On, with the
                // direction test reversed compared with the begin loop.
                RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType markerType = RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.Off;
                double distance = double.NaN;

                switch (EIIMD.Method)
                {
                    case IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance:
                        distance = (EIIMD.Entity as SignedDistanceParameter).Distance;
                        break;
                    case IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance:
                        distance = (EIIMD.Entity as SignedDistanceParameter).Distance + baseElement.Length;
                        break;
                    case IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint:
                        endPoint = (EIIMD.Entity as PointEntity2d).Coordinates;
                        break;
                    case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint:
                        if (EIIMD.GetExtendOrTrimDirection() == false)
                            markerType = RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.On;
                        endPoint = linEnt.BaseGeometry.StartPoint.Coordinates;
                        break;
                    case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint:
                        if (EIIMD.GetExtendOrTrimDirection())
                            markerType = RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.On;
                        endPoint = linEnt.BaseGeometry.EndPoint.Coordinates;
                        break;
                    case IntervalMarkerDefinition.ExtendOrTrimMethod.None:
                        continue;
                                
                }

                // Default parameter is the element's end, used when a bounding linear entity is
                // not Valid.
                double trimParameter = baseElement.EndPoint.Parameter;
                if (null != linEnt)
                {
                    if (linEnt.State == State.Valid)
                    {
                        trimParameter = GetExtendOrTrimParameter(
                            baseElement,
                            endPoint,
                            false,
                            EIIMD.ExtensionType
                            );
                            
                    }
                }
                else
                {
                    if (!Double.IsNaN(distance))
                    {
                        LinearPoint pt = baseElement.GetPointAtDistanceOffset(distance, 0.0);
                        trimParameter = pt.Parameter + pt.DistanceOnExtension;
                    }
                    else
                    {
                        trimParameter = GetExtendOrTrimParameter(
                             baseElement,
                             endPoint,
                             false,
                             EIIMD.ExtensionType
                             );

                    }
                }
                IntervalMarker newIntervalMarker = new IntervalMarker(trimParameter, markerType, EIIMD.IntervalTag, EIIMD.ExtensionType);
                list.Add(newIntervalMarker);
            }
            // IntervalMarker's own ordering sorts the list, so begin and end markers come out
            // interleaved by that order, not grouped by role.
            list.Sort();
            return list;
        }

        /// <summary>
        /// Finds the On and Off marker tags of the interval at the given index. It returns false
        /// unless both are found, and then the out values are int.MinValue for whichever is
        /// missing.
        /// </summary>
        private bool GetIntervalTags(int indexOfSublinearElement, out int tagOn, out int tagOff)
        {
            
            RalmeNo.GeometryModel.IntervalDefinition iD = IntervalDefinition;
            tagOn = int.MinValue;
            tagOff = int.MinValue;
            // A later On or Off for the same index overwrites an earlier one until both are found.
            foreach (IntervalMarker iM in iD.Intervals)
            {
                if (iM.IntervalIndex == indexOfSublinearElement)
                {
                    if (iM.MarkerType == RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.On)
                    {
                        tagOn = iM.MarkerTag;
                    }
                    else if (iM.MarkerType == RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.Off)
                    {
                        tagOff = iM.MarkerTag;
                    }
                }
                // The scan stops as soon as both tags are known.
                if (tagOn != int.MinValue && tagOff != int.MinValue)
                    break;
            }
            if (tagOff == int.MinValue || tagOn == int.MinValue)
                return false;
            return true;
        }

        /// <summary>
        /// Does nothing when either tag of the interval is missing.
        /// </summary>
        internal void RemoveInterval(int indexOfSublinearElement)
        {
            int tagOn;
            int tagOff;
            if (GetIntervalTags(indexOfSublinearElement, out tagOn, out tagOff))
            {
                RemoveInterval(tagOn, tagOff);
                
                // false lets ProcessIntervals drop the last interval, so removing the only
                // interval is possible.
                AffectGeometry(false);
            }
        }

        /// <summary>
        /// Removes the begin and end references of each interval that has both tags, then
        /// reprocesses geometry once for all of them.
        /// </summary>
        internal void RemoveIntervals()
        {
            // Here we need to remove all Intervals
            // For this we need to process all intervals
            for (int i = 0; i < ElementToTrim.IntervalsCount; i++)
            {
                int tagOn;
                int tagOff;
                // Intervals without a complete pair of tags are left as they are.
                if (GetIntervalTags(i, out tagOn, out tagOff))
                {
                    RemoveInterval(tagOn, tagOff);
                }
            }

            // We clean references
            AffectGeometry(false);
        }

        /// <summary>
        /// Removes at most one begin and one end definition: the first whose IntervalTag matches.
        /// Removal is by entity, so other markers on the same entity go as well.
        /// </summary>
        private void RemoveInterval(int tagOn, int tagOff)
        {
            foreach (IntervalMarkerDefinition iM in BeginIntervalMarkerDefinition)
            {
                if (iM.IntervalTag == tagOn)
                {
                    // The loop breaks right after the removal, so the lazily enumerated references
                    // are not walked further once changed.
                    RemoveBeginReferenceIntervalMarkerDefinitionRuleInterests(iM.Entity);
                    break;
                }
            }
            foreach (IntervalMarkerDefinition iM in EndIntervalMarkerDefinition)
            {
                if (iM.IntervalTag == tagOff)
                {
                    RemoveEndReferenceIntervalMarkerDefinitionRuleInterests(iM.Entity);
                    break;
                }
            }
        }

        /// <summary>
        /// Rebuilds the intervals from the current marker definitions and then makes the rule's
        /// target match the element. Throws when there is no element to trim or it has no geometry.
        /// </summary>
        internal void AffectGeometry(bool keepAtLeastOneInterval)
        {
            // Status entries from an earlier pass are cleared first, so only problems from this
            // pass remain.
            ClearErrorMessages();
            
            if (null == ElementToTrim)
            {
                throw new Exception("No trim element reference.");
            }
            if (null == ElementToTrim.BaseGeometry)
            {
                throw new Exception("Trim element does not have geometry.");
            }
            // The marker list is rebuilt from scratch on every call; nothing is carried over from
            // the previous pass.
            List<IntervalMarker> list = BuildTrimIntervalList();
            // keepAtLeastOneInterval is passed through unchanged: true from the setters and
            // Evaluate, false from the removals.
            ElementToTrim.ProcessIntervals(list, keepAtLeastOneInterval);
			// If processing left the element with an interval definition that is not yet the
			// target, it is attached. If the element lost its definition, the stale target is
			// dropped.
			if (null != ElementToTrim.IntervalDefinition)
			{
				if (null == IntervalDefinition)
				{
					AddMandatoryTargetEntity((uint)TargetTag.IntervalDefinition, ElementToTrim.IntervalDefinition);
				}
			}
			else if (null != IntervalDefinition)
			{
				// After this, IntervalDefinition reads null, which Evaluate relies on to decide
				// whether to delete the rule.
				RemoveTargetEntity((uint)TargetTag.IntervalDefinition, IntervalDefinition);
			}
		}

        /// <summary>
        /// With startMarker true, returns the first On marker carrying markerTag. With false,
        /// returns the first Off marker that follows that On marker in list order, whatever the Off
        /// marker's own tag.
        /// </summary>
        private IntervalMarker GetIntervalMarkerByTagFromList(IEnumerable<IntervalMarker> markerList, int markerTag, bool startMarker)
        {
            // Set once the matching On marker has been passed, and only when an end marker is
            // being looked for.
            bool bStartFound = false;
            foreach (IntervalMarker iM in markerList)
            {
                // Only On markers are compared with markerTag. Off markers are picked by position
                // alone.
                if (iM.MarkerType == RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.On)
                {
                    if (iM.MarkerTag == markerTag)
                    {
                        if (startMarker == true)
                            return iM;
                        else
                            bStartFound = true;
                    }
                }
                // The Off check runs in the same iteration, but the current marker there is On, so
                // the search moves on to later markers.
                if (bStartFound == true)
                {
                    if (iM.MarkerType == RalmeNo.GeometryModel.IntervalDefinition.IntervalMarkerType.Off)
                    {
                        if (startMarker == true) 
                            break;
                        else 
                            return iM;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Status tags this rule may set on itself. It has a single value, kept apart from the
        /// reference and target tags.
        /// </summary>
        private enum ErrorMessageTags
        {
            OverlappingInterval = 1000,
        }

        /// <summary>
        /// Removes the object status for each value of ErrorMessageTags, found by reflection over
        /// the enum, so new values are covered without changing this loop.
        /// </summary>
        private void ClearErrorMessages()
        {
            System.Array a = System.Enum.GetValues(typeof(ErrorMessageTags));
            for (int i = 0; i < a.Length; i++)
            {
                this.RemoveObjectStatus((uint)(ErrorMessageTags)a.GetValue(i));
            }
        }

        /// <summary>
        /// Turns a point into a parameter along baseElement. A negative result lies before the
        /// start and a result past the element's range lies after its end. beginningOfElement
        /// selects how an arc is extended; extendType selects arc or straight extension.
        /// </summary>
        private double GetExtendOrTrimParameter(LinearElement baseElement, DPoint3d toPoint, bool beginningOfElement, RalmeNo.GeometryModel.ExtendType extendType)
        {
            // Elements other than profile item will return the parameter at the distance from the reference element start point.

            // Profile items need a preliminary scan to see if the PI and the projection coordinates can be on the same vertical axis, if not
            // we project to the start or back of the profile.
            ProfileElement profileBaseElement = baseElement as ProfileElement;
            // For profiles, the point is placed by its X coordinate. Exact equality with either
            // end X gives that end's parameter directly.
            if (null != profileBaseElement)
            {
                if (toPoint.X == profileBaseElement.StartPoint.Coordinates.X)
                {
                    return profileBaseElement.StartPoint.Parameter;
                }
                else if (toPoint.X == profileBaseElement.EndPoint.Coordinates.X)
                {
                    // The end of a profile maps to ParameterDifference, its full parameter span.
                    return profileBaseElement.ParameterDifference;
                }
                else if (toPoint.X > profileBaseElement.StartPoint.Coordinates.X)
                {
                    // A point ahead of the start trims or extends the end by vertical projection,
                    // and the new span is the parameter. A failed projection falls back to the
                    // start parameter.
                    ProfileElement trimProfile = profileBaseElement.ExtendOrTrimEndByPointByVerticalProjection(toPoint, ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE);
                    if (null != trimProfile)
                    {
                        return trimProfile.ParameterDifference;
                    }
                    else
                    {
                        return profileBaseElement.StartPoint.Parameter;
                    }
                }
                else if (toPoint.X < profileBaseElement.StartPoint.Coordinates.X)
                {
                    // A point behind the start extends the beginning. Example: a span of 100 that
                    // grows to 130 gives -30, thirty units before the start.
                    ProfileElement trimProfile = profileBaseElement.ExtendOrTrimBeginByPointByVerticalProjection(toPoint, ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE);
                    if (null != trimProfile)
                    {
                        // If toPoint.X is NaN, none of the comparisons hold and the code goes on
                        // to the general projection below.
                        return -(trimProfile.ParameterDifference - profileBaseElement.ParameterDifference);
                    }
                    else
                    {
                        return profileBaseElement.ParameterDifference;
                    }
                }
            }
            //We need to get :
            // parameter on curve
            // distance on extension
            double parameterOnCurve = 0.0;
            // Offset of the last arc within a complex element. It stays 0 for the start side,
            // because the first sub-element begins where the complex begins.
            double arcCorrectionParameter = 0.0;
            // Perpendicular projection, which also reports how far past either end the foot of the
            // perpendicular lies.
            LinearPoint perpendicularPt = baseElement.ProjectPointOnPerpendicular(toPoint, ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE);
            // Arc extension is used only when the projection falls off the element. Points on the
            // element always take the straight parameter.
            if (extendType == RalmeNo.GeometryModel.ExtendType.Arc && perpendicularPt.IsOnExtension)
            {
                // This is where the curve defines the parameterOnCurve with the propreties :
                // p = [[p1]] + d => [[p1]]
                CircularArc element = baseElement as CircularArc;
                // For a complex, the arc is its first sub-element at the beginning or its last at
                // the end. A sub-element that is not an arc leaves element null.
                if (null == element)
                {
                    if (baseElement is LinearComplex)
                    {
                        var subLinearElements = (baseElement as LinearComplex).GetSubLinearElements();
                        if (beginningOfElement == true)
                            element = subLinearElements[0] as CircularArc;
                        else
                        {
                            // Example of the correction: a complex span of 150 ending in an arc
                            // spanning 40 gives an offset of 110, added to the parameter found on
                            // the arc.
                            element = subLinearElements[subLinearElements.Length - 1] as CircularArc;
                            if (element != null)
                            {
                                // The difference between the length of the arc and the complex defines
                                // the offset of the parameter to the correct point on the arc part of the complex.
                                arcCorrectionParameter = (baseElement as LinearComplex).ParameterDifference - element.ParameterDifference;
                            }
                        }
                    }
                }

                if (null != element)
                {
                    // Extending by the circumference minus the arc's length closes the arc into a
                    // full circle, so any point can be projected onto it.
                    double distanceToBeTrimmedOnCircle = ((2.0 * Math.PI * element.Radius) - element.Length);
                    // We extend the arc till we have the entire circle, then we extend again by the value we want to extrapolate/extend
                    CircularArc extendedArc = element.ExtendOrTrimEnd(distanceToBeTrimmedOnCircle) as CircularArc;

                    // Now we are sure we have the perpendicular of the extended element
                    // Also project the point on the extended element.
                    LinearPoint projectedPt = extendedArc.ProjectPointOnPerpendicular(toPoint, ComparisonHelpers.TRIMMING_LENGTH_TOLERANCE);

                    // We set the end point value with the trimmed value 
                    if (beginningOfElement == true)
                    {
                        // We check if the beginning point intersects the element or the full circle
                        if (projectedPt.Parameter > element.ParameterDifference)
                        {
                            // We are in the direction where we don't want to go
                            parameterOnCurve = -(extendedArc.ParameterDifference - projectedPt.Parameter);
                        }
                        else
                        {
                            // A start-side projection past the original arc's span lies on the
                            // added part of the circle. Example: circle span 100, projection 90,
                            // arc span 30 gives -(100 - 90) = -10, just before the start.
                            // Otherwise the projected parameter is used as it is.
                            parameterOnCurve = projectedPt.Parameter;
                        }
                    }
                    else
                    {
                        parameterOnCurve = projectedPt.Parameter;
                    }

                    // Correction is zero for plain arcs and for the start of a complex.
                    parameterOnCurve += arcCorrectionParameter;
                }
                else
                {
                    // No arc was available, so the extension continues in a straight line, as in
                    // the general case.
                    parameterOnCurve = perpendicularPt.Parameter + perpendicularPt.DistanceOnExtension;
                }
            }
            else
            {
                // Straight case: the parameter of the foot of the perpendicular plus any distance
                // past the element's end.
                parameterOnCurve = perpendicularPt.Parameter + perpendicularPt.DistanceOnExtension;
            }

            return parameterOnCurve;
        }

        /// <summary>
        /// Finds the interval bounded by a given entity with a given method. Begin definitions are
        /// matched to an interval by TagOn and end definitions by TagOff.
        /// </summary>
        private LinearEntity2d GetIntervalForEntityPoint(LinearEntity2d entity, IntervalMarkerDefinition.ExtendOrTrimMethod method)
        {
            LinearEntity2d ret = null;
            // The loop does not stop at a match, so the last matching begin definition wins.
            foreach (var IIMD in this.BeginIntervalMarkerDefinition)
            {
                if (IIMD.Entity == entity && IIMD.Method == method)
                {
                    // May give null if ElementToTrim has no interval with that TagOn, in which
                    // case the end definitions are searched next.
                    ret = ElementToTrim.GetIntervalWithTagOn(IIMD.IntervalTag);
                }
            }
            // End definitions are consulted only when no begin definition produced an interval.
            if (ret == null)
            {
                foreach (var IIMD in this.EndIntervalMarkerDefinition)
                {
                    if (IIMD.Entity == entity && IIMD.Method == method)
                    {
                        ret = ElementToTrim.GetIntervalWithTagOff(IIMD.IntervalTag);
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// The target's base linear entity, when present, is reported as referenced ahead of the
        /// entities the base class reports.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get 
            {
                // Null when AffectGeometry has removed the target, in which case only the base
                // class's entities are reported.
                IntervalDefinition intervalDefinition = IntervalDefinition;
                if (null != intervalDefinition)
                {
                    LinearEntity2d linearEntity = intervalDefinition.BaseLinearEntity2d;
                    if (null != linearEntity)
                    {
                        yield return linearEntity;
                    }
                }
                foreach (var entity in base.InternalReferencedEntities)
                {
                    yield return entity;
                }
            }
        }

        /// <summary>
        /// Filters out changes that should not re-evaluate this rule. Only changes that pass the
        /// base check and reach a target with a base linear entity count.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if (!base.HasImpact(changeInfo))
                return false;

            // Changes on embedded objects are ignored.
            if (changeInfo.IsOnEmbedded)
                return false;

            // Relationship changes on rules of this type count only when a relationship is added.
            if (changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.Action != Bentley.EC.Persistence.ChangeSetElementState.Added && changeInfo.ObjectType.Equals(typeof(IntervalDefinitionRule)))
                return false;

            // Changes on this one named relationship class are ignored.
            if (changeInfo.IsOnRelationship && changeInfo.RelationshipChangeInfo.RelationClass.Name == "FeaturizedEntity__FeaturizedEntity_IsRepresentationOf")
                return false;

            // Without a target, or a target without its base entity, there is nothing to
            // re-evaluate.
            var trimmedEntity = IntervalDefinition;
            if (null == trimmedEntity)
                return false;

            if (null == trimmedEntity.BaseLinearEntity2d)
                return false;

            return true;
        }

        /// <summary>
        /// Reports each interval and each pooled interval of the target's base entity as Changed.
        /// Nothing is reported when the target or its base entity is missing.
        /// </summary>
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
        {
            var trimmedEntity = IntervalDefinition;
            if (null == trimmedEntity)
                yield break;

            LinearEntity2d baseEntity = trimmedEntity.BaseLinearEntity2d;
            if (null == baseEntity)
                yield break;
            // Both the live intervals and those in LinearEntity2dIntervalsPoolList are reported,
            // so entries in the pool are also marked as changed.
            foreach (var interval in baseEntity.Intervals)
            {
                yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Changed, interval, false, false);
            }
            foreach (var interval in baseEntity.LinearEntity2dIntervalsPoolList)
            {
                yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Changed, interval, false, false);
            }
            yield break;
        }

        /// <summary>
        /// Called by the rule engine. A rule with nothing to trim marks itself for deletion.
        /// Otherwise it reprocesses the intervals, persists the element and the rule, and deletes
        /// itself if no interval definition remains.
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace,
            IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // Deletion is persisted at once and still reported as a success.
            if (ElementToTrim == null)
            {
                objectSpace.MarkForDeletion(this);
                objectSpace.PersistChanges(this);

                return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }

            int intervalMarkerCount = ElementToTrim.IntervalsCount;

            if (ElementToTrim != null)
            {
                // Must run before the IntervalDefinition check below, because it is AffectGeometry
                // that removes the target when the element no longer has an interval definition.
                AffectGeometry(true);

                // The element is persisted before the rule's own references are cleaned up.
                objectSpace.PersistChanges(ElementToTrim);

                // This is to remove in case the interval definition takes all the space
                if (null == IntervalDefinition)
                {
                    // Only definitions whose Method is None are removed here, for both roles,
                    // before the rule is marked for deletion.
                    foreach (IntervalMarkerDefinition t in EndIntervalMarkerDefinition)
                    {
                        //If the method = none we must get rid of the reference
                        if (t.Method == IntervalMarkerDefinition.ExtendOrTrimMethod.None)
                            RemoveReferenceIntervalMarkerDefinitionRuleInterests((uint)ReferenceTag.EndTrimElement, t.Entity);
                    }
                    foreach (IntervalMarkerDefinition t in BeginIntervalMarkerDefinition)
                    {
                        if (t.Method == IntervalMarkerDefinition.ExtendOrTrimMethod.None)
                            RemoveReferenceIntervalMarkerDefinitionRuleInterests((uint)ReferenceTag.BegTrimElement, t.Entity);
                    }
                    objectSpace.MarkForDeletion(this);
                }
                // Runs both for a rule that is kept and for one just marked for deletion.
                objectSpace.PersistChanges(this);
            }
            return new RuleEvaluationReport(RuleProcessingStatus.Success);
        }

        /// <summary>
        /// Replacing the holder changes what ElementToTrim returns, and with it every interval
        /// lookup and AffectGeometry.
        /// </summary>
        internal IObjectHolder ElementToTrimHolder
        {
            get { return m_elementToTrimHolder; }
            set { m_elementToTrimHolder = value; }
        }

        /// <summary>
        /// Returns true unconditionally.
        /// </summary>
        protected override bool EvaluateOnNew
        {
            get { return true; }
        }
    }
}
