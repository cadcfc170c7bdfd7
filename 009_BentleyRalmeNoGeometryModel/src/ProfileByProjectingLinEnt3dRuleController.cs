using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>
	/// Editor for a profile rule that projects a 3D linear element onto a plan reference. It adds a
	/// range toggle that defaults to true.
	/// </summary>
	public class ProfileByProjectingLinEnt3dRuleController : BaseProfileByRangeOffsetRuleController<ProfileByProjectingLinEnt3dRule>
	{
		private LinearEntity2dInPlan m_element2d;

		// An EntryHolder is an important mechanism.
		// It is indeed a clever and reliable way to group entries and make change in a group.
		// It is not complicated. You can simply work on the underlying entry in EntryHolder.Entry

		// the entries below are equivalent to the properties of the rule.
		private BoolEntryHolder m_isRange = new BoolEntryHolder(new BoolEntry(true));

		/// <summary>
		/// For internal use only
		/// </summary>
		public ProfileByProjectingLinEnt3dRuleController()
		{
			// initialize entries in case that it will be persisted as a new rule
			InitializeNullEntries(null, null); 
		}

		/// <summary>
		/// For internal use only
		/// </summary>
		/// <param name="objectSpace">ObjectSpace object that contains the rule</param>
		/// <param name="rule">ProfileByProjLinEnt3dRule rule</param>
		public ProfileByProjectingLinEnt3dRuleController(IObjectTracker objectSpace, ProfileByProjectingLinEnt3dRule rule)
			: base(objectSpace, rule)
		{
			// live entry holders to be synchronized to rule
			try
			{
				SetEntries();				
			}
			finally
			{
				InitializeNullEntries(null, null);
			}

			// passive entry holders which perform additional tasks such as synching model graphics
			SetPassiveEntries();
		}


		/// <summary>
		/// For internal use only
		/// </summary>
		/// <param name="element">Reference Linear Entity in plan</param>
		public void SetReferenceLineartEntity2dInPlan(LinearEntity2dInPlan element)
		{
			m_element2d = element;
		}

		#region public properties

		public BoolEntryHolder IsRange
		{
			get { return m_isRange; }
			set { m_isRange = value; }
		}
		#endregion

		#region private methods

		//Update the rule to reflect all the changes
		public override void UpdateRule()
		{
			// A rule is created only when none exists yet. An existing rule is left as it is, and
			// only m_factory, which must already be set, is passed in.
			if (CurrentRule == null)
			{
				CurrentRule = new ProfileByProjectingLinEnt3dRule(this.CivilModel, m_element2d, m_element, Deltaz.Entry, IsRange.Entry, CurrentDistanceDefinition, m_factory);
			}
		}

		//set all the required entries here
		private void SetEntries()
		{
			 // With no rule yet, the toggle falls back to true, matching the field's initial
			 // value.
			 m_isRange = new BoolEntryHolder(CurrentRule == null ? new BoolEntry(true) : CurrentRule.IsRange);
			 m_isRange.IsPassive = false;
			base.SetEntries();		
		}

		/// <summary>
		/// intialize the null entries
		/// </summary>
		/// <param name="distance">Initial value of distance while creation</param>
		/// <param name="direction">Initial value of distance while creation</param>
		private void InitializeNullEntries(SignedDistanceEntry distance, DirectionEntry direction)
		{
			base.InitializeNullEntries(distance, direction);
		}

		/// <summary>
		/// sets the passive entries
		/// </summary>
		private void SetPassiveEntries()
		{		
			base.SetPassiveEntries();

			UpdatePassiveEntries();
		}

		//update passive entries
		private void UpdatePassiveEntries()
		{
		}

		/// <summary>
		/// null the entries
		/// </summary>
		private void NullEntries()
		{
			base.NullEntries();
		}

		#endregion

		#region protected/internal methods for the derived classes
		/// <summary>
		/// Calls this class's hiding methods so the range toggle is rebuilt along with the base
		/// entries.
		/// </summary>
		protected override void UpdateEntries()
		{
			try
			{
				NullEntries();
				SetEntries();
			}
			finally
			{
				InitializeNullEntries(null, null);
			}
			SetPassiveEntries();
		}
		
		#endregion
	}
}
