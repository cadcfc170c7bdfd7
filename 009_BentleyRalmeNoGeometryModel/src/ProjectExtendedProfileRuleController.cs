using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This is a Controller for the rule <see cref="ProjectExtendedProfileRule"/>.  
    /// The Controller itself is not a rule, but is responsible for enforcing the integrity of the rule on which it acts.
    /// </summary> 
    public class ProjectExtendedProfileRuleController : GeometricRuleController<ProjectExtendedProfileRule>
    {
        /// <summary>
        /// Set only through SetReferenceLineartEntity2dInPlan; nothing in this type reads it, so it
        /// has no effect on the distance or the rule.
        /// </summary>
        LinearEntity2dInPlan m_element2d;
        
        // mandatory
        EntryHolder<DistanceEntry> m_distance;

        /// <summary>
        /// Nullary constructor.  Creates a new controller (descends from BaseRuleController), without any initially set rule.  
        /// </summary>
        public ProjectExtendedProfileRuleController()
        {
            // Without a rule to copy from, the distance starts at zero.
            InitializeNullEntries();
        }

        /// <summary>
        /// Constructor.  Creates a new controller (descends from BaseRuleController) based on the rule given.  
        /// If the given rule has null entries, internal controller spaces for those entries will be created, which will be initially defaulted.
        /// If the given rule has non-null entries (the proper constructors for a BaseGeometricRule ensure this), 
        /// internal controller spaces will be created and initialized to the given rule's entry values.
        /// </summary>
        /// <param name="objectSpace">The object space, used to create a new copy of given rule</param>
        /// <param name="rule">The bas rule, from which initial state of the controller will be created.</param>
        public ProjectExtendedProfileRuleController(Objects.IObjectTracker objectSpace, ProjectExtendedProfileRule rule) : base(objectSpace, rule)
        {
            // The controller holds a shallow copy of the rule's distance, so replacing its own
            // entry later does not swap the entry object inside the rule.
            InitializeNullEntries(rule.Distance);
        }

        /// <summary>
        /// Sets the reference in-plan linear entity.
        /// </summary>
        /// <param name="element">Handle to the reference element</param>
        public void SetReferenceLineartEntity2dInPlan(LinearEntity2dInPlan element)
        {
            m_element2d = element;
        }

        /// <summary>
        /// Public entry point onto InstallInternal, so callers can install this controller in an
        /// object space and civil model.
        /// </summary>
        public void Install( Objects.IObjectTracker  objectSpace, Model.CivilModel civilModel)
        {
            InstallInternal(objectSpace, civilModel);

        }
        /// <summary>
        /// Distance to which to extend profile in both the positive and negative direction
        /// </summary>
        public EntryHolder<DistanceEntry> Distance
        {
            get
            {
                return m_distance;
            }
        }

        /// <summary>
        /// Updates both the controller's holder and the rule's value, keeping them equal; the rule
        /// gets only the number, not the entry object.
        /// </summary>
        public void SetDistance(DistanceEntry val)
        {
            m_distance.Entry = val;
            // Assumes CurrentRule and its Distance are non-null, so SetDistance must not be called
            // before a rule is present.
            CurrentRule.Distance.Value = val.Value;
        }

        /// <summary>
        /// Called by BaseRuleController upon call to either of BaseRuleController.ActivateEntry, or BaseRuleController.InvalidateEntry.  
        /// This controller has no mandatory internal geometry to create.
        /// </summary>
        public override void UpdateRule()
        {
            
        }
        /// <summary>
        /// Called (internally by this type) upon user specification of optional entries, or controller specification of optional entries, 
        /// or deactivation of a specified entry.  
        /// </summary>
        private void SetPassiveEntries()
        {
            // Kept as its own step so the passive-entry work is reached through one path after the
            // entries are reset.
            UpdatePassiveEntries();
        }

        private void UpdatePassiveEntries()
        {
           
        }

        /// <summary>
        /// The Geometric Space for this controller.  At present, this controller does not specify any space; it simply makes decisions in terms of its specified entries.  
        /// No space is necessary to control the <see cref="ProjectExtendedProfileRule"/>.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            get
            {
                // Null means no geometric space; decisions are made from the distance entry alone.
                return null;
            }
        }

        /// <summary>
        /// Called by BaseRuleController in InitiateUpdate.  
        /// This reinitializes the state entries and updates the passive entries.
        /// </summary>
        protected override void UpdateEntries()
        {
            // The holder is reloaded from the rule's distance, so an update keeps the rule's value.
            InitializeNullEntries(CurrentRule.Distance);
            SetPassiveEntries();
        }

        /// <summary>
        /// Initializes all null state entries.
        /// </summary>
        /// <param name="distance">The distance entry that controls the behavior of this rule.</param>
        internal void InitializeNullEntries(DistanceEntry distance = null)
        {
            // A null distance gives a zero default, so m_distance is never null after any
            // constructor runs.
            if (distance != null)
            {
                m_distance = new EntryHolder<DistanceEntry>(distance.ShallowCopy() as DistanceEntry);
            }
            else
            {
                m_distance = new EntryHolder<DistanceEntry>(new DistanceEntry(0));
            }
        }
    }
}
