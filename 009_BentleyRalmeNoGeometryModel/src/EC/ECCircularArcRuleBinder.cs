using System;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircularArcRule"/> instances.
    /// </summary>
    public class ECCircularArcRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircularArcRule = "CircularArcRule";

        /// <summary>
        /// Property names for the class and its sub-classes.
        /// </summary>
        private const string PROP_CircularArcRule_Hand = "Hand";
        private const string PROP_CircularArcRule_StartDirectionMethod = "StartDirectionMethod";
        private const string PROP_CircularArcRule_EndDirectionMethod = "EndDirectionMethod";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircularArcRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class under the start-and-end linear element horizontal rule. The
                    // parent is built first through its Class getter. Create is the factory used
                    // when the schema needs a new instance.
                    m_class = ModelLightweightClass.Create<CircularArcRule>
                        (CLASS_CircularArcRule,
                        ECBaseStartAndEndLinElemRefHorizontalRuleBinder.Class,
                        CircularArcRule.Create);

                    // Enable the extraction of data from the native object.
                    LightweightOptionType.ValueDelegate valueDelegate = GetOptionDelegate;
                    LightweightOptionType.SetDelegate setDelegate = SetOptionDelegate;
                    // One option type serves all three properties. The delegates tell them apart
                    // only by the PropertyIndex passed as propertyData.
                    LightweightOptionType type = new LightweightOptionType(valueDelegate, setDelegate);

                    LightweightProperty prop = new LightweightProperty(PROP_CircularArcRule_Hand, type, PropertyIndex.Hand);
                    m_class.Add(prop);

                    // The schema name says direction method, but the value read and written is
                    // StartArcDefinitionMethod.
                    prop = new LightweightProperty(PROP_CircularArcRule_StartDirectionMethod, type, PropertyIndex.StartDirectionMethod);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_CircularArcRule_EndDirectionMethod, type, PropertyIndex.EndDirectionMethod);
                    // Holder delegates expose the related CircleRule through the relationship.
                    // They are registered once, while the class is built.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.Add(prop);
                }
                return m_class;
            }
        }

        /// <summary>
        /// EC Property indexes for this class.
        /// </summary>
        private enum PropertyIndex
        {
            /// <summary>
            /// Each value must match a case in both option delegates; a value without a case reads
            /// null and ignores writes.
            /// </summary>
            Hand = 1,
            StartDirectionMethod = 2,
            EndDirectionMethod = 3,
        }

        // Gets the requested property data from the circular arc rule.
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            optionEntryHandle = null;
            // An unknown index leaves the handle null.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Hand:
                    optionEntryHandle = (instanceData as CircularArcRule).Hand.OptionEntryHandle;
                    break;
                case PropertyIndex.StartDirectionMethod:
                    optionEntryHandle = (instanceData as CircularArcRule).StartArcDefinitionMethod.OptionEntryHandle;
                    break;
                case PropertyIndex.EndDirectionMethod:
                    optionEntryHandle = (instanceData as CircularArcRule).EndArcDefinitionMethod.OptionEntryHandle;
                    break;
            }
        }

        // Sets (replace) the requested property data in the circular arc rule.
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Hand:
                    (instanceData as CircularArcRule).Hand = new OptionEntry<Hand>(value);
                    break;
                case PropertyIndex.StartDirectionMethod:
                    (instanceData as CircularArcRule).StartArcDefinitionMethod = new OptionEntry<ArcDefinitionMethod>(value);
                    break;
                case PropertyIndex.EndDirectionMethod:
                    (instanceData as CircularArcRule).EndArcDefinitionMethod = new OptionEntry<ArcDefinitionMethod>(value);
                    break;
            }
        }

        /// <summary>
        /// Delegate used to get an instance of <see cref="IObjectHolder"/> that holds a related ECInstance for an ECClass.
        /// </summary>
        /// <param name="instance">The top level ECInstance to get an item from.</param>
        /// <param name="relation">The RelationshipClass defining the relationship between the ECClass to be
        /// retrieved and it's parent ECInstance.</param>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder result = null;

            // Only the relationship named exactly "CircularArcRule__CircleRule" is served. Any
            // other relationship returns null.
            if (relation.RelationshipClass.Name == "CircularArcRule__CircleRule")
            {
                result = ((CircularArcRule)instance).CircleRuleHolder;
            }
            return result;
        }

        /// <summary>
        /// Delegate used to set an instance of <see cref="IObjectHolder"/> that holds a
        /// related ECInstance for an ECClass.  Note that the <see cref="IObjectHolder"/>
        /// must be able to Set an ECInstance as well as retrieve the ECInstance.
        /// </summary>
        /// <param name="instance">The top level instance to set the item to.</param>
        /// <param name="relation">The RelationshipClass defining the relationship between the instance
        /// and the sub object being set.</param>
        /// <param name="holder">The <see cref="IObjectHolder"/> ECInstance that contains the
        /// ECInstances to be stored in the parent ECInstance.</param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Other relationship names are ignored, and the instance is left unchanged.
            if (relation.RelationshipClass.Name == "CircularArcRule__CircleRule")
            {
                ((CircularArcRule)instance).CircleRuleHolder = holder;
            }
        }
    }
}
