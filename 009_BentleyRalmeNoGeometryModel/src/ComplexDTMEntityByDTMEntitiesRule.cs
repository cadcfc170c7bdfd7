/*
 * Builds one terrain (the target DTM) out of an ordered list of source terrains, each tagged to be
 * merged or appended. Every source is held as a reference entry, and each entry records its
 * merge/append option and a position index. The constructors fill that list, create the target
 * entity and register this rule as its source. Then ConstructTarget folds the non-empty sources
 * into one triangulated DTM. OnPreEvaluation decides whether a change event should trigger that
 * rebuild, and it refreshes the source count that ConstructTarget uses to pick its starting DTM.
 * The accessors read, add, insert, replace and remove entries, and can walk nested complex rules
 * recursively.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using static Bentley.RalmeNo.Model.EnhancedRule;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel;
using Bentley.ECSystem;
using Bentley.ECSystem.Logging;
using Bentley.Logging;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.RalmeNo.TerrainModel.GraphicalFiltersModel;
using CLRDTM = Bentley.TerrainModelNET.DTM;

namespace Bentley.RalmeNo.GeometryModel {

	#region ComplexDTMEntityByDTMEntitiesRule

	/// <summary>
	/// Rule for complex DTM Entity creation from a list of source DTM's.
	/// Rule adds all of the source DTM Surface localExtents and elements into the target DTM Entity.
	/// Target DTM Entity maintains a list of Source DTM's and whether or not they Add or Subtract using merge.
	/// </summary>
    public class ComplexDTMEntityByDTMEntitiesRule : DTMEntitySourceRule {
        #region Constructors

        /// <summary>
        /// Created on first use by the Log property.
        /// </summary>
        ILogger m_logger = null;
        /// <summary>
        /// The edge option lives in this field rather than in the rule's entry table, unlike
        /// MaxSideLength. It defaults to Longest.
        /// </summary>
        private OptionEntry<DTMEdgeOption> m_edgeOption = new OptionEntry<DTMEdgeOption>(DTMEdgeOption.Longest);

        /// <summary>
        /// Builds a rule with no sources and no target entity. Only the MaxSideLength entry (100)
        /// is added.
        /// </summary>
        public ComplexDTMEntityByDTMEntitiesRule(CivilModel civilModel)
            : base(civilModel) {
            AddEntry((uint)EntryTag.MaxSideLength, new DistanceEntry(100));
        }

        /// <summary>
        /// Shared setup for both source-list constructors. Passing null for edgeOption and
        /// maxSideLength gives the defaults Longest and 100.
        /// </summary>
        public ComplexDTMEntityByDTMEntitiesRule(CivilModel civilModel, DTMEntity[] dTMEntity, MergeAppendEnum[] mergeAppendOptions, OptionEntry<DTMEdgeOption> edgeOption, DistanceEntry maxSideLength, IDTMEntityFactory factory) : base(civilModel) {
            ComplexDTMEntityByDTMEntitiesRuleInternal(civilModel, dTMEntity, mergeAppendOptions, edgeOption, maxSideLength, factory);
        }

        public ComplexDTMEntityByDTMEntitiesRule(CivilModel civilModel, DTMEntity[] dTMEntity, MergeAppendEnum[] mergeAppendOptions, IDTMEntityFactory factory) : base(civilModel) {
            ComplexDTMEntityByDTMEntitiesRuleInternal(civilModel, dTMEntity, mergeAppendOptions, null, null, factory);
        }

	    /// <summary>
	    /// The lengths are checked before anything is stored, so a mismatch throws with no entries
	    /// added, no target created and no evaluation run. Each entity i gets option i and index i.
	    /// The target starts from an empty DTM from the factory and lists this rule as its source.
	    /// UpdateDTM then runs the first build.
	    /// </summary>
	    private void ComplexDTMEntityByDTMEntitiesRuleInternal(CivilModel civilModel, DTMEntity[] dTMEntity, MergeAppendEnum[] mergeAppendOptions, OptionEntry<DTMEdgeOption> edgeOption, DistanceEntry maxSideLength, IDTMEntityFactory factory) {
            if (dTMEntity.Length == mergeAppendOptions.Length) {
		        for (int i = 0; i < dTMEntity.Length; i++)
		        {
		           // Each call to RuleReferenceList makes a fresh accessor over this rule's
		           // entries, so the entries themselves hold the state, not the accessor.
		           RuleReferenceList.Add(this,i, mergeAppendOptions[i], dTMEntity[i]);
		        }
            } else {
                throw new Exception("Entities count and mergeAppendOptions count do not match.");
            }

		    if (edgeOption == null) {
			  m_edgeOption = new OptionEntry<DTMEdgeOption>(DTMEdgeOption.Longest);
		    }
            else
            {
                m_edgeOption = edgeOption;
            }

            if (maxSideLength == null)
            {
                AddEntry((uint)EntryTag.MaxSideLength, new DistanceEntry(100));
            }
            else
            {
                AddEntry((uint)EntryTag.MaxSideLength, maxSideLength);
            }
            
            // The target must exist before AddSource and UpdateDTM, because both go through
            // TargetDTMEntity.
            SetTargetDTMEntity(factory.CreateDTMEntity(new CLRDTM()));
            TargetDTMEntity.AddSource(this);
            UpdateDTM(null);
        }
        #endregion

        #region Accessors

        /// <summary>
        /// Get the array of DTMEntities stored in the rule
        /// </summary>
        public DTMEntity[] DTMEntityList {
            get {
                // The array has one slot per entry, in list order. An entry whose referenced
                // object is not a DTMEntity leaves null in its slot.
                DTMEntity[] list = new DTMEntity[ComplexEntityList.Count];
                int listIndex = 0;
                foreach (ComplexDTMToDTMEntityRuleEntry item in ComplexEntityList) {
                    list[listIndex++] = item.ReferencedObject as DTMEntity;
                }
                return list;
            }
        }

        /// <summary>
        /// Return the count of DTMEntities refereced by the rule
        /// </summary>
        public int DTMEntityCount {
            get {
                // Counts every entry, including any whose reference is null.
                return RuleReferenceList.Count;
            }
        }

        /// <summary>
        /// Access the list of reference element entries.
        /// </summary>
        private RuleInterestAccessor<ComplexDTMToDTMEntityRuleEntry> ComplexEntityList {
            get {
                return RuleReferenceList;
            }
        }

        /// <summary>
        /// Get all nested rules
        /// </summary>
        public void GetNestedComplexRules(List<ComplexDTMEntityByDTMEntitiesRule> list) {
            // A null list is ignored rather than thrown on.
            if (list == null) {
                return;
            }

            // Pre-order walk: this rule comes before the complex rules of its sources. A complex
            // rule reached through two paths is added once per path.
            list.Add(this);
            foreach (ComplexDTMToDTMEntityRuleEntry item in ComplexEntityList) {
                if (item != null && item.DTMEntity != null && item.DTMEntity.GeometricRule is ComplexDTMEntityByDTMEntitiesRule) {
                    (item.DTMEntity.GeometricRule as ComplexDTMEntityByDTMEntitiesRule).GetNestedComplexRules(list);
                }
            }
        }

        /// <summary>
        /// Get all the nested entries (the ones of non complex type) in the rule
        /// </summary>
        public void GetNestedEntryList(List<ComplexDTMToDTMEntityRuleEntry> list) {
            // Flattens the tree to its leaves. Complex sources are replaced by their own leaf
            // entries, and this rule's own complex entries are never added. Entries with no
            // DTMEntity are skipped.
            if (list == null) {
                return;
            }
            foreach (ComplexDTMToDTMEntityRuleEntry item in ComplexEntityList) {
                if (item != null && item.DTMEntity != null) {
                    if (item.DTMEntity.GeometricRule is ComplexDTMEntityByDTMEntitiesRule) {
                        (item.DTMEntity.GeometricRule as ComplexDTMEntityByDTMEntitiesRule).GetNestedEntryList(list);
                    } else {
                        list.Add(item);
                    }
                }
            }
        }

        /// <summary>
        /// Get the DTMEntity at index
        /// </summary>
        public DTMEntity GetDTMEntityAt(int index) {
            // Any index outside 0..Count-1 gives null instead of throwing.
            if (index >= 0 && index < ComplexEntityList.Count) {
                return ComplexEntityList[index].ReferencedObject as DTMEntity;
            }
            return null;
        }

        /// <summary>
        /// Get the Boolean opertation
        /// </summary>
        public MergeAppendEnum GetMergeAppendOptionAt(int index) {
            // An index out of range returns Merge, which cannot be told apart from an entry that
            // really holds Merge.
            if (index >= 0 && index < ComplexEntityList.Count) {
                MergeAppendEnum option = ComplexEntityList[index].MergeAppendOption;
                return option;
            }
            return MergeAppendEnum.Merge;
        }

        /// <summary>
        /// Add DTMEntity to rule.  DTMEntity must be pre-existing and be at a lower index than this DTMEntity.
        /// </summary>
        public void AddDTMEntity(DTMEntity entity, MergeAppendEnum mergeAppendOption) {
            // The new entry's index is the count before adding. With 3 entries it gets index 3.
            RuleReferenceList.Add(this, DTMEntityCount, mergeAppendOption, entity);
        }
        
        /// <summary>
        /// Insert entity to rule.
        /// </summary>
        public void InsertDTMEntity(int index, DTMEntity entity, MergeAppendEnum mergeAppendOption) {
            // Only the inserted entry receives this index. Entries after it keep their old Index
            // values until UpdateDTMEntity renumbers them.
            RuleReferenceList.Insert(this, index, mergeAppendOption, entity);
        }
        
        /// <summary>
        /// Tags of the reference entries.
        /// </summary>
        internal enum ReferenceTags {
            /// <summary>
            /// Every source reference uses this one tag. The entry class also passes it to its
            /// base.
            /// </summary>
            ReferenceElement = 1,
        }

        /// <summary>
        /// Rule Entry Factory.
        /// </summary>
        private class MyRuleReferenceListFactory : OrderedNotMandatoryReferencesAccessor<ComplexDTMToDTMEntityRuleEntry> {
            /// <summary>
            /// Add and Insert park the index and option in these fields, so that Create, which
            /// takes no parameters, can put them on the entry it builds.
            /// </summary>
            private int m_index;
            private MergeAppendEnum m_option;

            public MyRuleReferenceListFactory(ComplexDTMEntityByDTMEntitiesRule r) : base(r) { }

            protected override ComplexDTMToDTMEntityRuleEntry Create() {
                return new ComplexDTMToDTMEntityRuleEntry(m_rule, m_option, m_index);
            }

            public void Add(IRule rule, int index, MergeAppendEnum option, DTMEntity entity) {
                m_index = index;
                m_option = option;
                // Adds a new entry for the entity, made with the index and option just stored.
                AddNew((uint)ReferenceTags.ReferenceElement, entity);
            }

            public void Insert(IRule rule, int index, MergeAppendEnum option, DTMEntity entity) {
                m_index = index;
                m_option = option;
                InsertNew(index, (uint)ReferenceTags.ReferenceElement, entity);
            }

        }

		private MyRuleReferenceListFactory RuleReferenceList{
			get{
				// A new accessor on every access. Any index or option left by an earlier Add does
				// not carry over.
				return new MyRuleReferenceListFactory(this);
			}
		}
        
        /// <summary>
        /// Remove the DTMEntity at index
        /// </summary>
        public void RemoveDTMEntity(int index) {
            var RuleReferenceList = new MyRuleReferenceListFactory( this );
            // The remaining entries keep their old Index values until UpdateDTMEntity runs.
            RuleReferenceList.RemoveAt(index);
        }

        /// <summary>
        /// After Deserialzation is complete update the DTMEntity indexes.
        /// </summary>
        public void UpdateDTMEntity() {
            // Renumbers the entries 0..n-1 in their current list order. This brings the stored
            // indexes back in line after load, insert or remove.
            int index = 0;
            foreach (ComplexDTMToDTMEntityRuleEntry item in RuleReferenceList) {
                item.Index = index;
                index++;
            }
        }

        /// <summary>
        /// Modify source DTM Entity
        /// </summary>
        public void SetDTMEntity(int index, DTMEntity entity, MergeAppendEnum mergeAppendOption) {
            // Changes the entry in place, setting its index, option and referenced entity, and
            // keeps its position in the list.
            ComplexDTMToDTMEntityRuleEntry item = RuleReferenceList[index];
            item.Index = index;
            item.MergeAppendOption = mergeAppendOption;
            item.SetReference(entity);
        }

        /// <summary>
        /// Modify source DTM Entities
        /// </summary>
		public void SetDTMEntity(DTMEntity[] dTMEntity, MergeAppendEnum[] mergeAppendOptions) {
			MyRuleReferenceListFactory RuleReferenceList = new MyRuleReferenceListFactory(this);
			// The list is cleared before the lengths are compared, so a mismatch throws with the
			// rule left holding no sources.
			RuleReferenceList.Clear();

			if (dTMEntity.Length == mergeAppendOptions.Length) {
				for (int i = 0; i < dTMEntity.Length; i++) {
					RuleReferenceList.Add(this, i, mergeAppendOptions[i], dTMEntity[i]);
				}
			} else {
				throw new Exception("Entities count and mergeAppendOptions count do not match.");
			}
		}

        /// <summary>
        /// Replace the last DTMEntity of the rule.
        /// </summary>
        public void SetLastDTMEntity(DTMEntity entity, MergeAppendEnum mergeAppendOption) {
            // Does nothing when the rule has no sources.
            if (DTMEntityCount > 0) {
                SetDTMEntity(DTMEntityCount-1, entity,mergeAppendOption);
            }
        }
        #endregion

        public OptionEntry<DTMEdgeOption> EdgeOption {
            get { return m_edgeOption; }
            set { m_edgeOption = value; }
        }

        public DistanceEntry MaxSideLength {
            get {
                // Null if the entry is missing or is not a DistanceEntry. CheckIntegrity reports
                // that case.
                return GetEntry((uint)EntryTag.MaxSideLength) as DistanceEntry;
            }
        }

        public void SetMaxSideLength(DistanceEntry maxSideLength) {
            // Swaps the current entry (read through MaxSideLength) for the new one under the same
            // tag.
            ReplaceEntry((uint) EntryTag.MaxSideLength, MaxSideLength, maxSideLength);
        }

        enum EntryTag
        {
            MaxSideLength = 1
        }

        /// <summary>
        /// Lazy loaded logger
        /// </summary>
        private ILogger Log {
            get {
                if (m_logger == null) {
                    // Named after the runtime type, so a subclass gets its own logger name.
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Merge or append the source terrains into the target terrain
        /// </summary>
        protected override CLRDTM ConstructTarget() {

            // DTMedit turns true as soon as the list has any entry, empty or not. DTMLoaded marks
            // that an append happened, which forces a final triangulation.
            bool DTMedit = false;
            bool DTMLoaded = false;

            // Clears the data-processing status from the previous run, so only warnings from this
            // build remain.
            RemoveObjectStatus((uint)ObjectStatusCategory.ObjectStatusCategoryType.DataProcessing);
            CLRDTM targetDTM = null;

            // CurrentNumberOfSources is refreshed in OnPreEvaluation. When the target has more
            // than one source, the result of this rule is appended to the DTM that
            // RollbackTargetDTM returns, instead of replacing it.
            if (CurrentNumberOfSources > 1) {
                targetDTM = RollbackTargetDTM();
            }

            CLRDTM firstTriagulatedDTM = null;
            try {
                foreach (ComplexDTMToDTMEntityRuleEntry item in ComplexEntityList) {
                    DTMedit = true;
                    // Empty sources are skipped entirely. For sources [empty X, A, B Merge], A
                    // becomes the base and B is merged into it.
                    if (item.DTMEntity.State != State.Empty) {

                        if (firstTriagulatedDTM == null) {
                            // The first non-empty source is cloned as the base whatever its
                            // option, so its own Merge/Append setting has no effect.
                            firstTriagulatedDTM = item.DTMEntity.DTM.Clone();
                        } else if (item.MergeAppendOption == MergeAppendEnum.Merge) {
                            // A merge needs both terrains triangulated. The clone keeps the source
                            // DTM unchanged, and the using block disposes it after the merge.
                            using (CLRDTM currentDTM = item.DTMEntity.DTM.Clone()) {

                                if (firstTriagulatedDTM.GetDtmState() != DtmState.Tin) {
                                    firstTriagulatedDTM.Triangulate();
                                }

                                if (currentDTM.GetDtmState() != DtmState.Tin) {
                                    currentDTM.Triangulate();
                                }

                                firstTriagulatedDTM.Merge(currentDTM);
                            }
                        } else if (item.MergeAppendOption == MergeAppendEnum.Append) {
                            // Append adds the source DTM itself, not a clone. Removing breaklines
                            // and TIN lines afterwards leaves the combined data to be triangulated
                            // again.
                            firstTriagulatedDTM.Append(item.DTMEntity.DTM);

                            firstTriagulatedDTM.DeleteFeaturesByType(DTMFeatureType.Breakline);
                            firstTriagulatedDTM.DeleteFeaturesByType(DTMFeatureType.TinLine);

                            DTMLoaded = true;
                        }
                    }
                }
                

                if (firstTriagulatedDTM != null)
                {
                    // Triangulates if the result is not already a TIN, or if anything was appended
                    // since the last triangulation.
                    if (!(firstTriagulatedDTM.GetDtmState() == DtmState.Tin) || DTMLoaded)
                    {
                        try
                        {
                            // If this triangulation fails, the failure is swallowed and the result
                            // may stay non-TIN. The point conversion below then does not run, and
                            // TriangulateDTM gets one more try after the target is assembled.
                            firstTriagulatedDTM.Triangulate();
                        }
                        catch (Exception)
                        {
                            // This is a complex rule just pass it on...
                        }
                    }


                    // Every feature is stamped with this rule's UserTag before the result is
                    // combined with the target.
                    CivilDTM.SetUserTagForAllFeatures(firstTriagulatedDTM, UserTag);


                    if (firstTriagulatedDTM.GetDtmState() == DtmState.Tin)
                    {
                        // Runs only on a TIN result.
                        CivilDTM.ConvertPointsToPointFeatures(firstTriagulatedDTM, UserTag, 10000);
                    }

                    if (targetDTM != null)
                    {
                        // The intermediate DTM is disposed once its content has been appended into
                        // the rolled-back target.
                        targetDTM.Append(firstTriagulatedDTM);
                        firstTriagulatedDTM.Dispose();
                    }
                    else
                    {
                        targetDTM = firstTriagulatedDTM;
                    }


                    if (targetDTM.GetDtmState() != DtmState.Tin)
                    {
                        TriangulateDTM(targetDTM);
                    }
                }
                else if ( !DTMedit ) {
                    // The list has no entries at all, so the current target DTM is kept as it is.
                    // If entries exist but all are empty, targetDTM stays as the rollback result,
                    // or null.
                    targetDTM = TargetDTMEntity.DTM;
                }
            } catch (Exception e) {
                // Trims the message, removes spaces and upper-cases it before matching. For
                // example, "Merge DTM encloses old TIN" becomes "MERGEDTMENCLOSESOLDTIN".
                string errMsg = e.Message.Trim().Replace(" ", "").ToUpper();
                if (errMsg == "MERGEDTMENCLOSESOLDTIN")
                {
                    AddObjectStatus("DTMMERGEAPPEND", ObjectStatusCategory.ObjectStatusCategoryType.Warning,
                        (uint)ObjectStatusCategory.ObjectStatusCategoryType.DataProcessing, TargetDTMEntity.Name,
                        StringLocalizer.Instance.GetLocalizedString("MergeAppendError"), StringLocalizer.Instance.GetLocalizedString("MergingTerrainEnclosesTerrain"));
                }
                else if (errMsg == "MERGETINSDONOTINTERSECT")
                {
                    AddObjectStatus("DTMMERGEAPPEND", ObjectStatusCategory.ObjectStatusCategoryType.Warning,
                        (uint)ObjectStatusCategory.ObjectStatusCategoryType.DataProcessing, TargetDTMEntity.Name,
                        StringLocalizer.Instance.GetLocalizedString("MergeAppendError"), StringLocalizer.Instance.GetLocalizedString("MergingTerrainsDoNotOverlap"));
                }
                else
                {
                    AddObjectStatus("DTMMERGEAPPEND", ObjectStatusCategory.ObjectStatusCategoryType.Warning,
                        (uint) ObjectStatusCategory.ObjectStatusCategoryType.DataProcessing, TargetDTMEntity.Name,
                        StringLocalizer.Instance.GetLocalizedString("MergeAppendError"),
                        StringLocalizer.Instance.GetLocalizedString("MergingUnknownError"));
                }
                // On any failure the build gives no DTM and reports its cause only through the
                // warning status added above.
                return null;
            }
            return targetDTM;
        }


        protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents) {

            bool sourceChanged = false;

            // Check events that triggered this rule to evaluate
            if (TargetDTMEntity != null) {
                // The rule evaluates if any event concerns an object other than the target. If
                // only the target changed, for example from this rule's own output, evaluation is
                // rejected.
                foreach (ObjectChangeInfo evt in changeEvents) {
                    if (evt.CLRObject != TargetDTMEntity) {
                        // A source changed -> Evaluate rule
                        sourceChanged = true;
                        break;
                    }
                }
            } else {
                sourceChanged = true;
            }

            if (TargetDTMEntity != null) {
                // The count is refreshed even when evaluation will be rejected, so ConstructTarget
                // sees the current number of sources.
                CurrentNumberOfSources = TargetDTMEntity.GetAllDTMEntitySources(objectSpace).Count;
            }

            if (!sourceChanged) {
                return TargetEvaluationStatus.Rejected;
            }

            return TargetEvaluationStatus.Accepted;
        }
        protected override void CheckIntegrity(ModelIntegrityReport report) {

            base.CheckIntegrity(report);
            // Both checks are reported, so a rule missing its length entry and its sources
            // produces two logs.
            if (MaxSideLength == null) {
                report.AddLog(true, this, " : Missing MaxSideLength.");
            }

            if (DTMEntityCount < 1) {
                report.AddLog(true, this, " : Missing DTMEntity.");
            }
        }

		protected internal override DTMFeatureUserTagRange UserTagRange{
 			get { return DTMFeatureUserTagRange.DTMFeaturesFromComplex; }
		}

        public override string SourceName {
            get { return StringLocalizer.Instance.GetLocalizedString("ComplexTerrainSource"); }
        }

        public override string IconName {
            get { return "Civil_DTM_Complex"; }
        }

        public enum MergeAppendEnum {
            Merge,
            Append
        }

        #region ILoadable Members

        protected override bool EvaluateOnNew {
            get { return true; }
        }

        #endregion

        /// <summary>
        /// Leaves every field at its default and adds no MaxSideLength entry.
        /// </summary>
        protected ComplexDTMEntityByDTMEntitiesRule() { }
        internal static ComplexDTMEntityByDTMEntitiesRule Create() {
            return new ComplexDTMEntityByDTMEntitiesRule();
        }
    }

	#endregion

	#region ComplexDTMToDTMEntityRuleEntry

	 /// <summary>
    /// Reference Entry Class for ComplexDTMEntityByDTMEntitiesRule.GeometricRule.RuleInterest.
	/// </summary>
	public class ComplexDTMToDTMEntityRuleEntry : TimeStampedRuleInterest {

        /// <summary>
        /// Decides how ConstructTarget combines this entry's DTM: merged into the result, or
        /// appended to it.
        /// </summary>
        private ComplexDTMEntityByDTMEntitiesRule.MergeAppendEnum m_mergeAppendOption;
        private IRule m_rule;
        /// <summary>
        /// -1 until the constructor or the owning rule sets a position. UpdateDTMEntity renumbers
        /// it from list order.
        /// </summary>
        private int m_index = -1; // temporary used during serialization.

        /// <summary>
        /// The base tag is always ReferenceElement, the same tag the rule's accessor uses for every
        /// source.
        /// </summary>
        internal ComplexDTMToDTMEntityRuleEntry(IRule rule, ComplexDTMEntityByDTMEntitiesRule.MergeAppendEnum mergeAppendOption, int index)
            : base((int) ComplexDTMEntityByDTMEntitiesRule.ReferenceTags.ReferenceElement) {
            m_mergeAppendOption = mergeAppendOption;
            m_index = index;
            m_rule = rule;
        }

        /// <summary>
        /// Entry that determines whether to Merge or Append the DTMEntity element.
        /// </summary>
        public ComplexDTMEntityByDTMEntitiesRule.MergeAppendEnum MergeAppendOption {
            get { return m_mergeAppendOption; }
            set { m_mergeAppendOption = value; }
        }

        /// <summary>
        /// Temporary Index used for serialization/deserialization.
        /// </summary>
        public int Index {
            get { return m_index; }
            set { m_index = value; }
        }

        public IRule GetRule() {
            // An entry built without a rule, through the parameterless constructor, falls back to
            // the base class Rule on its first call and keeps it from then on.
            if (m_rule == null) {
                m_rule = base.Rule;
            }
            return m_rule;
        }
        public DTMEntity DTMEntity {
            get {
                // Null when nothing is referenced or the referenced object is not a DTMEntity.
                // ConstructTarget reads this property directly.
                return ReferencedObject as DTMEntity;
            }
        }
        public void SetReference(DTMEntity entity) {
            SetReferencedObject(entity);
        }

        protected ComplexDTMToDTMEntityRuleEntry() { }
        internal static ComplexDTMToDTMEntityRuleEntry Create() {
            return new ComplexDTMToDTMEntityRuleEntry();
        }

    }

	#endregion

}
