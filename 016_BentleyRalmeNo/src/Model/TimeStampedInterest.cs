using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using ECO = Bentley.ECObjects.ECObjects;

namespace Bentley.RalmeNo.Model
{
    #region TimeStampedInterest
    /// <summary>
    /// Represents a rule interest. This rule interest type associates a referenced model object
    /// to an EnhancedRule, and a tag of type int to make the association unique among all the TimeStampedInterests
    /// referencing that rule.
    /// <para />
    /// The tag and the time are stored as properties of the model relationship info instance.
    /// </summary>
    public class TimeStampedInterest : BaseRuleInterest, IModelRelationshipInfoHolder
    {
        static internal void Register(IECSchema schema)
        {
            // The factory lets the relationship layer build an empty interest when it reads one
            // back; tag and time are then filled from the stored properties.
            ModelRelationshipInfoClassHandle handle = ModelRelationshipInfoInstance.AddClass<TimeStampedInterest>(schema, () => new TimeStampedInterest());
            // Tag is stored as an integer, so the getter's (int) cast matches only if it was
            // written through SetIntProperty.
            handle.AddProperty(PROP_Tag, ECO.IntegerType);
            // Time is stored as a double and read back by GetDoubleProperty, which yields 0 when
            // it is unset.
            handle.AddProperty(PROP_Time, ECO.DoubleType);
        }

        private ModelRelationshipInfoInstance m_info;

        /// <summary>
        /// The relationship layer may replace the instance created in the constructor, so later
        /// property reads go to the supplied one.
        /// </summary>
        void IModelRelationshipInfoHolder.SetModelRelationshipInfo(ModelRelationshipInfoInstance info)
        {
            m_info = info;
        }

        private Entity m_referencedObject;
        internal void SetParent(EnhancedRule parent)
        {
            m_parent = parent;
        }
        private EnhancedRule m_parent;
        public EnhancedRule Rule { get { return m_parent; } }

        ModelRelationshipInfoInstance IModelRelationshipInfoHolder.Info { get { return m_info; } }

        #region MyRegion
        const string PROP_Tag = "Tag";
        internal const string PROP_Time = "Time";
        #endregion

        #region MyRegion
        protected int GetIntProperty(string accessString)
        {
            object val = m_info.GetProperty(accessString);
            // A tag never written reads back as 0 rather than failing, so an untagged interest and
            // one tagged 0 look the same.
            return null == val ? 0 : (int)val;
        }

        protected void SetIntProperty(string accessString, int val)
        {
            // AddProperty is used for both first write and later updates; the value's runtime type
            // must match the type registered for the property, or the matching getter's unboxing
            // cast will throw.
            m_info.AddProperty(accessString, val);
        }

        protected bool GetBooleanProperty(string accessString)
        {
            object val = m_info.GetProperty(accessString);
            return null == val ? false : (bool)val;
        }

        protected void SetBooleanProperty(string accessString, bool val)
        {
            m_info.AddProperty(accessString, val);
        }

        protected double GetDoubleProperty(string accessString)
        {
            object val = m_info.GetProperty(accessString);
            return null == val ? 0d : (double)val;
        }

        protected void SetDoubleProperty(string accessString, double val)
        {
            m_info.AddProperty(accessString, val);
        }
        #endregion

        #region Constructors
        protected TimeStampedInterest() : base()
        {
            // Every constructor chains here, so m_info exists before any property getter or setter
            // runs; the helpers below dereference it without a null check.
            m_info = new ModelRelationshipInfoInstance(this);
        }

        protected TimeStampedInterest(Entity referencedObject) : this()
        {
            SetReferencedObject(referencedObject);
        }

        /// <summary>
        /// Initializes a new instance of the TimeStampedInterest class.
        /// </summary>
        public TimeStampedInterest(EnhancedRule parent) : this()
        {
            // The parent is only recorded here; the referenced object stays null until
            // SetReferencedObject is called.
            m_parent = parent;
        }
        #endregion

        #region BaseRuleInterest implementation
        /// <summary>
        /// Returns the value of Tag.
        /// <para />
        /// Tag identifies an instance of the class associated to a rule.
        /// Multiple interest instances can be created for the same rule, differentiated by the use of tag.
        /// </summary>
        protected override int _GetTag()
        {
            return GetIntProperty(PROP_Tag);
        }

        protected override void _SetTag(int tag)
        {
            SetIntProperty(PROP_Tag, tag);
        }

        /// <summary>
        /// Returns the value of the field that stores reference to the model object associated to the rule.
        /// </summary>
        protected override Entity GetReferencedObject()
        {
            return m_referencedObject;
        }

        /// <summary>
        /// Sets the value of the field that stores reference to the model object associated to the rule.
        /// </summary>
        protected override void SetReferencedObject(Entity obj)
        {
            m_referencedObject = obj;
        }

        /// <summary>
        /// The unresolved flag lives only in memory and is never written to m_info, so it is not
        /// kept with the tag and time.
        /// </summary>
        internal void SetIsReferenceUnresolved(bool isReferenceUnresolved)
        {
            m_isReferenceUnresolved = isReferenceUnresolved;
        }

        public override bool IsReferenceUnresolved
        {
            get
            {
                return m_isReferenceUnresolved;
            }
        }
        private bool m_isReferenceUnresolved { get; set; }
        #endregion
    }
    #endregion
}
