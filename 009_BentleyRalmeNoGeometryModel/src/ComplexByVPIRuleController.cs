using Bentley.RalmeNo.Objects;
using System.Runtime.CompilerServices;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Exposes a high level interface to the rule's input data.
    /// Built for VPIRule, but hopefully it can take on more generic forms.
    /// </summary>
    public class ComplexByVPIRuleController : ProfileCurveBetweenElementsRuleController
    {
        #region Constructors 

        /// <summary>
        /// Default Constructor
        /// </summary>
        public ComplexByVPIRuleController() { InitializeNullEntries(); }

        /// <summary>
        /// Constructor from current rule's object space
        /// </summary>
        public ComplexByVPIRuleController(IObjectTracker objectSpace, ComplexVPIHelper complexRule)
        {
            // Construct a new ProfileCurveBetweenElementsRule to work with
            this.CurrentRule = ProfileCurveBetweenElementsRule.Create();
            // This constructor does not call InitializeNullEntries, so Slope stays null until
            // UpdateEntries runs.
            m_currentPIRule = complexRule;
        }

        #endregion Constructors 

        #region Entries

        /// <summary>
        /// The slope to use between VPI
        /// </summary>
        public EntryHolder<SlopeEntry> Slope { get { return m_slope; } }
        
        #endregion Entries

        #region Public properties
        /// <summary>
        /// The current profile complex by VPI rule
        /// </summary>
        public ComplexVPIHelper CurrentComplexVPIHelper { get { return m_currentPIRule; } }
        #endregion Public properties

        #region Public Methods
        /// <summary>
        /// Set the current profile rule being worked on
        /// </summary>
        /// <param name="rule">The rule to work on.</param>
        public void SetPIRule(ComplexVPIHelper rule) { m_currentPIRule = rule; }
        #endregion Public Methods

        #region Private Methods
        /// <summary>
        /// Initialize the entry holders to zero
        /// </summary>
        private void InitializeNullEntries()
        {
            // The slope is given a zero default only when it is missing, so an existing holder is
            // kept.
            if (m_slope == null) { m_slope = new EntryHolder<SlopeEntry>(new SlopeEntry(0.0)); }
            base.InitializeNullEntries();
        }
        /// <summary>
        /// Remove entries from rule
        /// </summary>
        private void NullEntries()
        {
            base.NullEntries();
        }

        private void SetEntries()
        {
            // A fresh zero-slope holder replaces the current one on every update.
            m_slope = new EntryHolder<SlopeEntry>(new SlopeEntry(0.0));
            base.SetEntries();
        }

        /// <summary>
        /// Set any non-active entries independent of rule type.  (E.G. FromElement)
        /// </summary>
        private void SetPassiveEntries() 
        {
            base.SetPassiveEntries();
            // Passive entries are refreshed after the base class sets its own.
            UpdatePassiveEntries();
        }

        /// <summary>
        /// Update any non-active entries, in particular: LateralOffset and ArcLength. 
        /// </summary>
        protected override void UpdateEntries()
        {
            // The finally block restores the defaults even if setting the entries throws. Passive
            // entries are then set on the restored state, and only when no exception was thrown.
            try
            {
                // All entries are Null'ed to set defaults.
                this.NullEntries();

                // Set active entries 
                this.SetEntries();
            }
            finally
            {
                // Return Null entries to defaults.
                this.InitializeNullEntries();
            }

            // Set passive entries
            this.SetPassiveEntries();
        }

        /// <summary>
        /// Update any non-active entries, (i.e. not determined by this.RuleType property).
        /// </summary>
        internal void UpdatePassiveEntries()
        {
        }

        #endregion Private Methods

        #region Private fields
        /// <summary>
        /// Current PI rule being worked on
        /// </summary>
        private ComplexVPIHelper          m_currentPIRule;
        /// <summary>
        /// The current slope to apply between VPIs
        /// </summary>
        private EntryHolder<SlopeEntry>   m_slope;
        #endregion Private fields
    }   // ComplexByVPIRuleController 
}
