using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Xml;
using Bentley.RalmeNo.SchemaType;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A RuleInterest class to Define How to Extend or Trim the End of the Linear Element.
    /// <para>Rule Interest's Data Managed:</para>
    /// <para>1. IntervalMarkerDefinition - Base on <see cref="IntervalMarkerDefinition"/>.</para>
	/// </summary>	
	internal sealed class IntervalMarkerDefinitionRuleInterest : TimeStampedRuleInterest
    {
		/// <summary>
		/// Cached holder rule; see GetRule.
		/// </summary>
		private IRule						m_rule;
		private int							m_intervalTag;
        private OptionEntry<IntervalMarkerDefinition.ExtendOrTrimMethod>	m_method = new OptionEntry<IntervalMarkerDefinition.ExtendOrTrimMethod> (IntervalMarkerDefinition.ExtendOrTrimMethod.None);
		/// <summary>
		/// New interests start as PreserveGeometry until the constructor or the ExtensionType
		/// setter replaces the value.
		/// </summary>
		private OptionEntry<ExtendType>	    m_extension = new OptionEntry<ExtendType> (ExtendType.PreserveGeometry);
        /// <summary>
        /// A hard reference, used only for PointEntity2d targets; other entities are kept through
        /// the soft referenced object.
        /// </summary>
        private IObjectHolder               m_heldPointEntity2dHolder = new ObjectHolder();
    
        //A hard reference is needed to <see cref="PointEntity2d"/> due to the potential for cross reference cycles in some use cases.
        // e.g., A TerrainModel can have a reference in an InclusiveEdge TemporaryBreakLine to a Catchment
        //       which can have a second reference to a TerrainModel in TerrainModelDesignOptionRuleInterests' ElementToAlign.
        //       This will cause cross reference cycles at a point in time when neither of these object exist in memory.
        //       When one of them is reloaded while the other reference is still null the intended value will not be kept. 


		// Constructors.
        /// <summary>Default constructor.</summary>
        private IntervalMarkerDefinitionRuleInterest()
        {
        }

        /// <summary>Create an IntervalMarkerDefinitionRuleInterest object.</summary>
        /// <returns>An IntervalMarkerDefinitionRuleInterest object.</returns>
        internal static IntervalMarkerDefinitionRuleInterest Create()
        {
            return new IntervalMarkerDefinitionRuleInterest();
        }

		/// <summary>Constructor to create an IntervalMarkerDefinitionRuleInterest with initial values.</summary>
		/// <param name="info">IntervalMarkerDefinition base information passed in.</param>
        internal IntervalMarkerDefinitionRuleInterest (IntervalMarkerDefinition info)
        {
			// Copies method, tag and extension type. The entity goes only into the hard holder,
			// and only when it is a point.
			ExtendOrTrimMethod.Value = info.Method;
            m_intervalTag = info.IntervalTag;
			ExtensionType.Value = info.ExtensionType;

            if (info.Entity is PointEntity2d)
                m_heldPointEntity2dHolder.ObjectReference = info.Entity;
		}
      
        /// <summary> Gets the <see cref="IntervalDefinitionRule"/>.</summary>      
        private IntervalDefinitionRule IntervalDefinitionRule
        {
            get
            {
                // GetRule runs twice here, but the second call returns the cached m_rule.
                return (GetRule() != null) ? GetRule() as IntervalDefinitionRule : null;
            }
        }
        /// <summary>Return the IntervalMarkerDefinition object.</summary>
        public IntervalMarkerDefinition GetIntervalMarkerDefinition()
		{
            Entity entity = Entity;
            IntervalDefinitionRule intervalDefinitionRule = IntervalDefinitionRule;

            // The base element comes from the owning rule, not from the interest, so without a
            // rule there is nothing to trim.
            LinearEntity2d baseElement = (intervalDefinitionRule != null) ? intervalDefinitionRule.ElementToTrim : null;

            // Without a rule an empty definition is returned; the stored method is kept.
            if (intervalDefinitionRule == null)
                return new IntervalMarkerDefinition();
 
            IntervalMarkerDefinition intervalDefinition = null;

            switch (ExtendOrTrimMethod.Value)
            {
                case IntervalMarkerDefinition.ExtendOrTrimMethod.None:
                    return new IntervalMarkerDefinition();
                case IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedStartDistance:
                    // The "as" casts give null when the stored entity does not match the method,
                    // so the definition is built with a null target.
                    intervalDefinition = new IntervalMarkerDefinition(baseElement, entity as SignedDistanceParameter, true, m_intervalTag);
                    break;
                case IntervalMarkerDefinition.ExtendOrTrimMethod.BySignedEndDistance:
                    intervalDefinition = new IntervalMarkerDefinition(baseElement, entity as SignedDistanceParameter, false, m_intervalTag);
                    break;
                case IntervalMarkerDefinition.ExtendOrTrimMethod.ByPoint:
                    intervalDefinition = new IntervalMarkerDefinition(baseElement, entity as PointEntity2d, m_intervalTag);
                    break;
                case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint:
                    intervalDefinition = new IntervalMarkerDefinition(baseElement, entity as LinearEntity2d, true, m_intervalTag);
                    break;
				case IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint:
					intervalDefinition = new IntervalMarkerDefinition(baseElement, entity as LinearEntity2d, false, m_intervalTag);
					break;
			}

			// intervalDefinition is null only when the stored method is outside the enum cases.
			// The method then returns null instead of an empty definition.
			if (intervalDefinition != null)
				intervalDefinition.ExtensionType = ExtensionType.Value;

            return intervalDefinition;
        }
		
		/// <summary>Set an IntervalMarkerDefinition object.</summary>
		/// <param name="info">the IntervalMarkerDefinition object that defined how to extend or trim the end or start of the linear element.</param>
		public void SetIntervalMarkerDefinition(IntervalMarkerDefinition info)
		{
			// Only the method and the entity are copied. The tag and the extension type keep their
			// current values.
			ExtendOrTrimMethod.Value = info.Method;
			Entity = info.Entity;
		}

		/// <summary>Set the holder rule for this interest.</summary>
		/// <param name="rule">The rule holding this rule interest.</param>
        internal void SetRule (IRule rule)
        {
            m_rule = rule;
        }
	
        /// <summary>Get the holder rule for this interest.</summary>
        /// <returns>The holder rule.</returns>
        internal IRule GetRule()
        {
            // Resolved lazily from the base rule and then cached. A later change to base.Rule is
            // not seen once m_rule is set.
            if (m_rule == null)
                m_rule = base.Rule;

            return m_rule;
        }
		
		/// <summary>Gets or set the trim interval marker method.</summary>
		public OptionEntry<IntervalMarkerDefinition.ExtendOrTrimMethod> ExtendOrTrimMethod
		{
			get {return m_method;}
            set {m_method = value;}
        }

		/// <summary>Gets or set the extension type.</summary>
		public OptionEntry<ExtendType>ExtensionType
		{
			get {return m_extension;}
            set {m_extension = value;}
        }

        /// <summary>Gets or set the reference to the entity that defines where the trim or extend of the linear element occur.</summary>
        internal Entity Entity
        {
            get 
            { 
                return base.ReferencedObject; 
            }
            set 
            {
                // Soft reference; it may resolve to null while the referenced entity is not in
                // memory.
                base.SetReferencedObject(value); //Sets a Soft Reference to the Entity.

                // Another Strategy (a Hard Reference) has been employed for our PointEntity2d for the reason that it could
                // result in a potentially circular reference.
                PointEntity2d pointEntity2d = value as PointEntity2d;
                // A non-point value clears the holder to null, so a point held earlier is dropped
                // when the target becomes an element or a distance.
                m_heldPointEntity2dHolder.ObjectReference = pointEntity2d;
            }
        }
	
		/// <summary>Gets or set the interval marker tag.</summary>
		public int IntervalTag
		{
			get {return m_intervalTag;}
			set {m_intervalTag = value;}
		}

		/// <summary>Reverse the start reference to end reference.</summary>
		public void ReverseReferenceToElement()
		{
			// Only the element start/end methods swap. Point and distance methods are left
			// unchanged, and the entity reference never changes.
			if (m_method.Value == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint)
			{
				m_method.Value = IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint;
			}
			else if (m_method.Value == IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementStartPoint)
			{
				m_method.Value = IntervalMarkerDefinition.ExtendOrTrimMethod.ByElementEndPoint;
			}
		}

		/// <summary>Update the tag: an identifying number for referencing the position along a linear element at which an intervening event may occur.</summary>
		/// <param name="tag">An identifying number that applies to terrain model vertices, design roadway tagged cross sections, and/or 
        /// linear element profile sections. </param>
		public void SetTag(int tag)
		{
            this._SetTag(tag);
		}

        /// <summary>Get or set the held PointEntity2d ObjectHolder.</summary>
        internal IObjectHolder HeldPointEntity2dHolder
        {
            get
            {
                return m_heldPointEntity2dHolder;
            }
            set
            {
                m_heldPointEntity2dHolder = value;
            }
        }
    }
}
