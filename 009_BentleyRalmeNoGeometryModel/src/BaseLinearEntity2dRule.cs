using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECObjects;
using Bentley.GeometryNET;
using System.Collections;

namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// Base class for rules producing <see cref="LinearEntity2d"/> target entity.
	/// </summary>
	public abstract class BaseLinearEntity2dRule : BaseEntity2dRule
		{
		#region ErrorMessages

		internal enum ErrorMessages
			{
			Invalid = 1,
			}

		#endregion

		/// <summary>
		/// Stored only. Nothing shown here reads it apart from ReverseStatus.
		/// </summary>
		private bool m_reverse = false;

		/// <summary>
		/// Protected internal constructor for internal derived implementations.
		/// </summary>
		protected internal BaseLinearEntity2dRule()
			{
			}

		/// <summary>
		/// Target TAG for the implementation of <see cref="TargetEntityTag"/>, always zero since
		/// there is only one target allowed.
		/// </summary>
		protected override uint TargetEntityTag
			{
			// Tag 0 is the only target slot for 2D linear rules.
			get { return 0; }
			}

		/// <summary>
		/// Constructor for the base class instances, that the OWNED and DRIVEN functionalities are supported.
		/// They are specified via the CivilModel and LinearEntity2d set as target, can be set later too.
		/// </summary>
		/// <param name="civilModel">Specifies the target, where the rule belongs to.</param>
		/// <param name="targetLinearElement">Target to be set as the driven target.</param>
		public BaseLinearEntity2dRule(CivilModel civilModel, LinearEntity2d targetLinearElement) : base(civilModel)
			{
			SetTargetEntity(targetLinearElement);
			}

		/// <summary>
		/// Base constructor with target LinearEntity.
		/// </summary>
		/// <param name="civilModel"></param>
		/// <param name="targetLinearElement"></param>
		/// <param name="targetIsOwned"></param>
		public BaseLinearEntity2dRule(CivilModel civilModel, LinearEntity2d targetLinearElement, bool targetIsOwned) : base(civilModel)
			{
			if (targetIsOwned)
				SetOwnedTargetEntity(targetLinearElement);
			else
                SetTargetEntity(targetLinearElement);
			}

		/// <summary>
		/// Base constructor.
		/// </summary>
		/// <param name="civilModel"></param>
		public BaseLinearEntity2dRule(CivilModel civilModel) : base(civilModel)
			{
			}

        /// <summary>
        /// Gets or sets whether the target is reversed.
        /// </summary>
        public bool ReverseStatus
			{
			get { return m_reverse; }
			set { m_reverse = value; }
			}

		/// <summary>
		/// Gets the target linear entity.
		/// </summary>
		public LinearEntity2d TargetLinearEntity
			{
			get { return TargetEntity as LinearEntity2d; }
			}

		/// <summary>
		/// Determines whether the geometry class is overridden. The base implementation returns false.
		/// </summary>
		protected virtual bool WantToOverrideGeommetryClass
			{
			get { return false; }
			}

		/// <summary>
		/// Gets the geometry class of the target. The base implementation returns <see cref="GeometryClass.Normal"/>.
		/// </summary>
		public virtual GeometryClass GeometryClass
			{
			get { return GeometryClass.Normal; }
			}


        /// <summary>
        /// Returns the default null, overrides can cause the Parent to be set.
        /// </summary>
        protected virtual GeometricSpace OverrideGeometricSpace
            {
            get { return null; }
            }

        /// <summary>
        /// Sets the target <see cref="LinearEntity2d"/>.
        /// </summary>
        /// <param name="target">This is the target <see cref="LinearEntity2d"/>, may not be null.</param>
        /// <param name="owned">The <see cref="GeometricEntity.OwnerRule"/> of the target is owned by the rule.</param>
        public virtual void SetTargetEntity(LinearEntity2d target, bool owned)
			{
			// An existing target is replaced in place, and the owned flag is ignored on that path.
			// The flag applies only when no target exists yet.
			if (TargetLinearEntity != null)
				{
                ReplaceTargetEntity(target);
				}
			else if (owned)
				{
				SetOwnedTargetEntity(target);
				}
			else
                SetTargetEntity(target);
            // Runs after the target is attached, since it reads TargetLinearEntity.BaseGeometry.
            AssignCurveSetInfo();
            }

        /// <summary>
        /// Construct curve set info call from the target LinearEntity.
        /// </summary>
        /// <returns></returns>
        private List<CurveSetInfo> GetCurveSetInfo()
            {
            // this - should be IGeometryTagProvider (this rule targets a LinearEntity2D as Element automatically true)
            List<CurveSetInfo> retVal = new List<CurveSetInfo>();
            // Rules that do not implement IGeometryTagProvider return null. A provider that has no
            // tags gives an empty list instead.
            IGeometryTagProvider provider = this as IGeometryTagProvider;
            if (provider == null)
                return null;
            List<GeometryTagBucket> tags = provider.GetValidGeometryTags();
            if (tags == null)
                return retVal;
            int count = 0;
            foreach (GeometryTagBucket tag in tags)
                {
                CurveSetInfo entry = new CurveSetInfo();
                entry.CurveSetComponentType = (ushort) tag.GeometryTag.CurveSetComponent;
                entry.TagInComplex = tag.GeometryTag.ElementTag;
                // The first entry is flagged as start and the last as end. A single tag gets both
                // flags.
                if (count == 0)
                    entry.SetIsStart();

                if (count == tags.Count - 1)
                    entry.SetIsEnd();
                retVal.Add(entry);
                count++;
                }

            return retVal;
            }

        /// <summary>
        /// Copies the provider's tags onto the sub-elements of the target LinearComplex, one per
        /// index. This happens only when the sub-element count equals the tag count.
        /// </summary>
        protected void AssignCurveSetInfo()
            {
            IGeometryTagProvider provider = this as IGeometryTagProvider;
            if (provider == null)
                return;

            // TargetLinearEntity.BaseGeometry - should be a LinearComplex
            if (TargetLinearEntity == null)
                return;
            LinearElement element = TargetLinearEntity.BaseGeometry;
            List<GeometryTagBucket> tags = provider.GetValidGeometryTags();
            LinearComplex complex = element as LinearComplex;
            if (complex != null && tags != null && complex.GetSubLinearElements().Length == tags.Count)
                {
                int i = 0;
                // we assume that if tag already has some information we leave it alone and dont change it
                foreach (GeometryTagBucket tag in tags)
                    {
                    CurveSetInfo subInfo = complex.GetCurveSetInfoByIndex(i);
                    if (subInfo == null)
                        subInfo = new CurveSetInfo();
                    if (subInfo.CurveSetComponentType != 0)
                        return;

                    i++;
                    }

                i = 0;
                foreach (GeometryTagBucket tag in tags)
                    {
                    CurveSetInfo subInfo = complex.GetCurveSetInfoByIndex(i);
                    if (subInfo == null)
                        subInfo = new CurveSetInfo();
                    subInfo.CurveSetComponentType = (ushort) tag.GeometryTag.CurveSetComponent;
                    subInfo.TagInComplex = tag.GeometryTag.ElementTag;
                    if (i == 0)
                        subInfo.SetIsStart();
                    if (i == tags.Count - 1)
                        subInfo.SetIsEnd();
                    // The info is written back explicitly, because a fresh CurveSetInfo created
                    // for a null slot would otherwise be lost.
                    complex.SetCurveSetInfoByIndex(i, subInfo);
                    i++;
                    }
                }
            }

        /// <summary>
        /// Gets the target 2d space, <see cref="LinearEntity2d.GeometricSpace"/> as <see cref="TwoDSpace"/> that was
        /// set in the in <see cref="SetTargetEntity"/>.
        /// </summary>
        public override TwoDSpace TargetTwoDSpace
			{
			get { return TargetLinearEntity != null ? TargetLinearEntity.GeometricSpace as TwoDSpace : null; }
			}

		IEnumerable<PointEntry> PointEntries
			{
			get
				{
				foreach (Entry entry in Entries)
					if (entry is PointEntry)
						yield return entry as PointEntry;
				}
			}

		/// <summary>
		/// Determines if the target geometric entity is owned by this rule. If the target is driven, <see langword="false"/>
		/// will be returned.
		/// </summary>
		internal bool OwnsTarget
			{
			get { return IsTargetOwned(TargetLinearEntity); }
			}

		/// <summary>
		/// Gets the points that this linear entity controls, that will be impacted if this linear entity has its geometry changed in some way.
		/// </summary>
		internal IEnumerable<PointEntity2d> PointEntitiesAffectedByRule
			{
			get
				{
				foreach (PointEntry entry in PointEntries)
					if (entry.PointElement.IsConstrained)
						yield return entry.PointElement;
				}
			}

		/// <summary>
		/// Returns the target TAGged object of this rule.
		/// </summary>
		public override GeometricEntity TargetGeometricEntity
			{
			get { return TargetLinearEntity; }
			}

		/// <summary>
		/// Determine if this rule has a target requiring persistence refreshes and impacts with client changes. Default returns true
		/// and classes implementing this must implement the requirements to determine the answer properly.
		/// </summary>
		/// <param name="changeInfo"></param>
		/// <returns></returns>
		protected override bool HasImpact(ObjectChangeInfo changeInfo)
			{
			if (!base.HasImpact(changeInfo))
				return false;
			if (System.Object.ReferenceEquals(changeInfo.CLRObject, this) && changeInfo.IsOnRelationship)
				{
				// Relationship changes on these four interval-marker relationship classes on this
				// rule are treated as having no impact on the target.
				if (changeInfo.RelationshipChangeInfo.RelationClass.Name == "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Back" ||
					changeInfo.RelationshipChangeInfo.RelationClass.Name == "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead" ||
					changeInfo.RelationshipChangeInfo.RelationClass.Name == "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back" ||
					changeInfo.RelationshipChangeInfo.RelationClass.Name == "TransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead")
					return false;
				}
			return true;
			}

		/// <summary>
		/// Implement this function if the Linear Entity may be able to be cascade deleted (e.g. all of its target clients are about to be marked for deletion as well)
		/// </summary>
		/// <param name="objectSpace"></param>
		public virtual void CascadeDelete(IObjectTracker objectSpace)
			{
			// Only this rule is marked. The caller decides whether cascade deletion applies.
			objectSpace.MarkForDeletion(this);
			}

		/// <summary>
		/// Returns the target curve information, if any. One tuple per logical target with a CurveSetInfo and a unique tag, such that
		/// multiple tuples may share the same CurveSetInfo object.
		/// </summary>
		/// <param name="needPersist">Set to true if we need persistence after evaluation to make this list correct for calling client code. A tuple that is set to null for CurveSetInfo or tag values is always an indication that we need to persist.</param>
		/// <returns></returns>
		protected virtual List<Tuple<CurveSetInfo, string>> GetTargetCurveSetInfoInternal(out bool needPersist)
			{
			needPersist = false;
			List<CurveSetInfo> info = GetCurveSetInfo();
			if (info == null)
				return null;
			List<Tuple<CurveSetInfo, string>> pairs = new List<Tuple<CurveSetInfo, string>>();
			foreach (CurveSetInfo pair in info)
				{
				// The tag string is taken from TagInComplex, so tuples built here share no
				// CurveSetInfo and needPersist stays false.
				Tuple<CurveSetInfo, string> newPair = new Tuple<CurveSetInfo, string>(pair, pair.TagInComplex);
				pairs.Add(newPair);
				}
			return pairs;
			}

		/// <summary>
		/// Returns the target curve information, if any.
		/// </summary>
		/// <param name="needPersist">Set to true if we need persistence after evaluation to make this list correct for calling client code. A tuple that is set to null for CurveSetInfo indicates that we need to persist.</param>
		/// <returns></returns>
		public List<Tuple<CurveSetInfo, string>> GetTargetCurveSetInfo(out bool needPersist)
			{
			return GetTargetCurveSetInfoInternal(out needPersist);
			}
		}
	}
