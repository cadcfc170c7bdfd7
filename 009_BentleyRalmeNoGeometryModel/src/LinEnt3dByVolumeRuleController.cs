using Bentley.RalmeNo.Objects;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.GeometryModel.LccController;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry.LccManagement;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
	{
	///<summary>
	/// Controller to create and maintain an <see cref="LinEnt3dByVolumeRule"/>.
	/// </summary>
	public class LinEnt3dByVolumeRuleController : GeometricRuleController<LinEnt3dByVolumeRule>
		{
		/// <summary>
		/// Creates a new controller and an empty ("new") rule.
		/// </summary>
		public LinEnt3dByVolumeRuleController()
			{
			// The holders get defaults here so the properties and UpdateRule never see a null
			// holder before the user sets any value.
			InitializeNullEntries();
			}

		/// <summary>
		/// Creates a new controller and an empty ("new") rule.
		/// </summary>
		/// <param name="factory">a factory for obtaining the underlying geometric model.</param>
		public LinEnt3dByVolumeRuleController(ILinearEntity3dFactory factory)
			{
			// Defaults come first so a controller built from a factory alone still has usable side
			// slope, free board and volume values.
			InitializeNullEntries();

			m_factory = factory;
			}

		/// <summary>
		/// Creates a new controller and sets it up to manage the specified rule.
		/// </summary>
		/// <param name="objectSpace">the geometric model that owns the specified rule.</param>
		/// <param name="rule">the <see cref="LinEnt3dByVolumeRule"/> to manage.</param>
		public LinEnt3dByVolumeRuleController(IObjectTracker objectSpace, LinEnt3dByVolumeRule rule)
			: base(objectSpace, rule)
			{
			// The finally block runs even if copying from the rule throws, so every holder is
			// filled either from the rule or with defaults.
			try
				{
				SetEntries();

				m_referenceEntity = rule.ReferenceEntity;
				}
			finally
				{
				InitializeNullEntries();
				}

			// This runs after the entries are copied, so any passive flags it sets apply to the
			// copies and are not lost to fresh holders.
			SetPassiveEntries();

			// CurrentRule is set last, once the holders mirror this rule.
			CurrentRule = rule;
			}

		/// <summary>
		/// Sets the user up to begin installation.
		/// </summary>
		/// <param name="objectSpace">the geometric model to which the rule will belong.</param>
		/// <param name="civilModel">the Civil model the rule will belong to.</param>
		/// <param name="space">the space in which the rule will exist, per the geometric model.</param>
		/// <param name="factory">a factory for obtaining the underlying geometric model.</param>
		public void Install(IObjectTracker objectSpace, Model.CivilModel civilModel, ThreeDSpace space, ILinearEntity3dFactory factory)
			{
			// The factory and space are kept for UpdateRule, which creates the rule later from the
			// reference entity the user picks.
			InstallInternal(objectSpace, civilModel);

			m_factory = factory;

			m_geometricSpace = space;
			}

		/// <summary>
		/// Makes sure that whatever rule exists is up to date.
		/// </summary>
		public override void UpdateRule()
			{
			// A rule is only built once; later edits go through the existing rule, so this method
			// never rebuilds it.
			if (CurrentRule == null)
				{
				// A reference that is neither a plan entity nor a 3D entity, including null,
				// leaves CurrentRule null.
				if (ReferenceEntity is LinearEntity2dInPlan)
					{
					CurrentRule = new LinEnt3dByVolumeRule(CivilModel, (LinearEntity2dInPlan)m_referenceEntity,
													m_topOrBottom.Entry, m_sideSlope.Entry,
													m_freeBoard.Entry, m_targetVolume.Entry, m_factory);
					}
				else if (ReferenceEntity is LinearEntity3d)
					{
					CurrentRule = new LinEnt3dByVolumeRule(CivilModel, (LinearEntity3d)m_referenceEntity,
													m_topOrBottom.Entry, m_sideSlope.Entry,
													m_freeBoard.Entry, m_targetVolume.Entry, m_factory);
					}
				}
			else
				{
				// An existing rule takes the values the user set, also those of new entries given
				// through SetFreeBoard, SetSideSlope or SetTargetVolume, which the rule does not hold.
				CurrentRule.FreeBoard.Value = m_freeBoard.Entry.Value;
				CurrentRule.SideSlope.Value = m_sideSlope.Entry.Value;
				CurrentRule.TargetVolume.Value = m_targetVolume.Entry.Value;
				}
			}

		/// <summary>
		/// Gets the free board.
		/// </summary>
		/// <value>The free board.</value>
		public EntryHolder<DistanceEntry> FreeBoard
			{
			get { return m_freeBoard; }
			}
		/// <summary>
		/// Gets the side slope.
		/// </summary>
		/// <value>The side slope.</value>
		public EntryHolder<SlopeEntry> SideSlope
			{
			get { return m_sideSlope; }
			}
		/// <summary>
		/// Gets the target volume.
		/// </summary>
		/// <value>The target volume.</value>
		public EntryHolder<VolumeEntry> TargetVolume
			{
			get { return m_targetVolume; }
			}

		/// <summary>
		/// Gets the pond design method.
		/// </summary>
		/// <value>The design method.</value>
		public OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>> PondDesignMethod
			{
			get { return m_topOrBottom; }
			}

		/// <summary>
		/// Creeates a new "free board" <see cref="Entry"/> as a copy of the one specied.
		/// </summary>
		/// <param name="newEntry">an entry</param>
		public void SetFreeBoard(DistanceEntry newEntry)
			{
			m_freeBoard.Entry = newEntry;
			}

		/// <summary>
		/// Creates a new "side slope" <see cref="Entry"/> as a copy of the one specied.
		/// </summary>
		/// <param name="newEntry">an entry</param>
		public void SetSideSlope(SlopeEntry newEntry)
			{
			m_sideSlope.Entry = newEntry;
			}

		/// <summary>
		/// Creeates a new "target volume" <see cref="Entry"/> as a copy of the one specied.
		/// </summary>
		/// <param name="newEntry">an entry</param>
		public void SetTargetVolume(VolumeEntry newEntry)
			{
			m_targetVolume.Entry = newEntry;
			}

        /// <summary>
        /// Gets the reference entity.
        /// </summary>
        /// <value>The reference entity.</value>
		public LinearEntity ReferenceEntity
			{
			get { return m_referenceEntity; }
			}
		/// <summary>
		/// Sets the reference entity3d.
		/// </summary>
		/// <param name="referenceEntity3d">The reference entity3d.</param>
        public void SetReferenceEntity3d(LinearEntity3d referenceEntity3d)
			{
			m_referenceEntity = referenceEntity3d;
			}
		/// <summary>
		/// Sets the reference entity2d in plan.
		/// </summary>
		/// <param name="referencePlanEntity">The reference plan entity.</param>
        public void SetReferenceEntity2dInPlan(LinearEntity2dInPlan referencePlanEntity)
            {
            m_referenceEntity = referencePlanEntity;
            }

		/// <summary>
		/// Only null holders are replaced, so values copied from a rule are kept and only the gaps
		/// get defaults, e.g. a 1.0 free board and a 1000.0 target volume.
		/// </summary>
		private void InitializeNullEntries()
			{
			if (m_topOrBottom == null)
				{
				m_topOrBottom = new OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>>(new OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>(DTMPondDesignCriteria.DTMPondDesignMethodEnum.OffsetInvert));
				}

			if (m_freeBoard == null)
				{
				m_freeBoard = new EntryHolder<DistanceEntry>(new DistanceEntry(1.0));
				}
			if (m_sideSlope == null)
				{
				m_sideSlope = new EntryHolder<SlopeEntry>(new SlopeEntry(1.0));
				}
			if (m_targetVolume == null)
				{
				m_targetVolume = new EntryHolder<VolumeEntry>(new VolumeEntry(1000.0));
				}
			}

		private void InitEntries()
			{
			m_sideSlope.IsPassive = false;
			m_freeBoard.IsPassive = false;
			m_targetVolume.IsPassive = false;
			}

		private void SetEntries()
			{
			// The reference is copied along with the entries so the controller's view matches the
			// rule it edits.
			m_referenceEntity = CurrentRule.ReferenceEntity;
			m_topOrBottom = new OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>>(CurrentRule.PondDesignMethod);
			// Shallow copies let the user edit values in the controller without changing the
			// rule's own entries until the rule is updated.
			m_freeBoard = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.FreeBoard.ShallowCopy());
			m_sideSlope = new EntryHolder<SlopeEntry>((SlopeEntry)CurrentRule.SideSlope.ShallowCopy());
			m_targetVolume = new EntryHolder<VolumeEntry>((VolumeEntry)CurrentRule.TargetVolume.ShallowCopy());
			}

		private void SetPassiveEntries()
			{
			}

		/// <include file='doc.xml' path='doc/member[@name="UpdateEntries"]/*' />
		protected override void UpdateEntries()
			{
			// As in the editing constructor, defaults fill any holder left unset when copying
			// fails.
			try
				{
				SetEntries();
				}
			finally
				{
				InitializeNullEntries();
				}

			SetPassiveEntries();
			}

		/// <summary>
		/// Gets the geometric space.
		/// </summary>
		/// <value>The geometric space.</value>
		public override GeometricSpace GeometricSpace
			{
			get { return m_geometricSpace; }
			}

		EntryHolder<DistanceEntry> m_freeBoard;
		EntryHolder<VolumeEntry> m_targetVolume;
		EntryHolder<SlopeEntry> m_sideSlope;
		OptionEntryHolder<OptionEntry<DTMPondDesignCriteria.DTMPondDesignMethodEnum>>
											m_topOrBottom;
		LinearEntity m_referenceEntity;
		ILinearEntity3dFactory m_factory;
        ThreeDSpace m_geometricSpace;
		}
	}
