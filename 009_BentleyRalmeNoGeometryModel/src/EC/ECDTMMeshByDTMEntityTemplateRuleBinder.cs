/*
 * Builds and caches the concrete lightweight EC class for DTMMeshByDTMEntityTemplateRule, derived
 * from the enhanced-rule class, with DTMMeshByDTMEntityTemplateRule.Create as its factory. It
 * registers three string properties and two boolean properties. They share one string type and one
 * boolean type, whose delegates switch on the PropertyIndex stored as each property's data. The
 * string type also has an is-null delegate, so a null field is reported to the EC layer as null
 * rather than as a value. Object-holder delegates tie the rule to its target DTMMeshComponent
 * through the DTMMeshComponent__DTMMeshByDTMEntityTemplateRule relationship, and only in the
 * forward direction.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;


namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECDTMMeshByDTMEntityTemplateRuleBinder
    {
        #region Class Definition
        const string CLASS_DTMMeshByDTMEntityTemplateRule = "DTMMeshByDTMEntityTemplateRule";
        const string PROP_DTMMeshByDTMEntityTemplateRule_TemplateName = "TemplateName";
        const string PROP_DTMMeshByDTMEntityTemplateRule_TemplateXMLFragment = "TemplateXMLFragment";
        const string PROP_DTMMeshByDTMEntityTemplateRule_TemplateUpdate = "TemplateUpdate";
        const string PROP_DTMMeshByDTMEntityTemplateRule_TemplateLibraryPath = "TemplateLibraryPath";
        const string PROP_DTMMeshByDTMEntityTemplateRule_TemplateIsImperial = "TemplateIsImperial";

        /// <summary>
        /// Numbering starts at 1. The values are only keys passed back as property data, so each
        /// one must stay distinct and must match the switch cases in the delegates below.
        /// </summary>
        private enum PropertyIndex
        {
            TemplateName = 1,
            TemplateXMLFragment = 2,
            TemplateUpdate = 3,
            TemplateLibraryPath = 4,
            TemplateIsImperial = 5,
        }

        static ModelLightweightClass m_class;
        
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // A factory is passed here, unlike in the abstract binders, so the EC layer
                    // can create new rule objects. The base class comes from
                    // ECClassBinder<ECEnhancedRuleBinder>.Class.
                    m_class = ModelLightweightClass.Create<DTMMeshByDTMEntityTemplateRule>(CLASS_DTMMeshByDTMEntityTemplateRule, ECClassBinder<ECEnhancedRuleBinder>.Class, DTMMeshByDTMEntityTemplateRule.Create);

                    // Lets the EC layer store and fetch relationship holders on a rule instance
                    // through GetObjectHolder and SetObjectHolder below.
                    m_class.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));

                    LightweightStringType lwStringType = new LightweightStringType(new LightweightStringType.ValueDelegate(GetStringDelegate), new LightweightStringType.SetDelegate(SetStringDelegate));
                    // Only the string type gets an is-null delegate. No such delegate is set on
                    // the boolean type.
                    lwStringType.IsNullDelegate = new IsNullDelegate(PropertyNullDelegate);

                    LightweightBooleanType lwBoolType = new LightweightBooleanType(new LightweightBooleanType.ValueDelegate(GetBoolDelegate), new LightweightBooleanType.SetDelegate(SetBoolDelegate));

                    LightweightProperty prop;

                    // Properties are added in the order name, library path, XML fragment, update,
                    // imperial, which differs from the enum's numbering. The enum value stored
                    // with each property, not its position, selects the field in the delegates.
                    prop = new LightweightProperty(PROP_DTMMeshByDTMEntityTemplateRule_TemplateName, lwStringType, PropertyIndex.TemplateName);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_DTMMeshByDTMEntityTemplateRule_TemplateLibraryPath, lwStringType, PropertyIndex.TemplateLibraryPath);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_DTMMeshByDTMEntityTemplateRule_TemplateXMLFragment, lwStringType, PropertyIndex.TemplateXMLFragment);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_DTMMeshByDTMEntityTemplateRule_TemplateUpdate, lwBoolType, PropertyIndex.TemplateUpdate);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_DTMMeshByDTMEntityTemplateRule_TemplateIsImperial, lwBoolType, PropertyIndex.TemplateIsImperial);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        #endregion

        #region Lightweight Delegates

        /// <summary>
        /// Reports yes only when the selected string field is null; an empty string still counts as
        /// a value. An index with no case here, such as TemplateUpdate or TemplateIsImperial,
        /// reports no.
        /// </summary>
        private static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            LWIsNullReturnValue returnValue = LWIsNullReturnValue.no;
            PropertyIndex properyType = (PropertyIndex)propertyData;
            switch (properyType)
            {
                case PropertyIndex.TemplateName:
                    {
                        if ((instanceData as DTMMeshByDTMEntityTemplateRule).TemplateName == null)
							returnValue = LWIsNullReturnValue.yes;
                        break;
                    }

                case PropertyIndex.TemplateLibraryPath:
                    {
                        if ((instanceData as DTMMeshByDTMEntityTemplateRule).TemplateLibraryPath == null)
                            returnValue = LWIsNullReturnValue.yes;
                        break;
                    }

                case PropertyIndex.TemplateXMLFragment:
                    {
                        if ((instanceData as DTMMeshByDTMEntityTemplateRule).TemplateXMLFragment == null)
                            returnValue = LWIsNullReturnValue.yes;
                        break;
                    }
            }

            return returnValue;
        }

        /// <summary>
        /// Returns the selected string field as stored, which may be null; the is-null delegate is
        /// what tells the EC layer about null. An index with no case returns the empty string the
        /// method starts with.
        /// </summary>
        static private string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
			string item = "";
			
            PropertyIndex properyType = (PropertyIndex)propertyData;
            switch (properyType)
            {
                case PropertyIndex.TemplateName:
                    {
                        item = (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateName;
                        break;
                    }
                case PropertyIndex.TemplateLibraryPath:
                    {
                        item = (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateLibraryPath;
                        break;
                    }
                case PropertyIndex.TemplateXMLFragment:
                    {
                        item = (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateXMLFragment;
                        break;
                    }
            }

            return item;
        }

        /// <summary>
        /// Stores value unchanged, including null, into the string field chosen by the index.
        /// Unknown indexes are ignored.
        /// </summary>
        static private void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            PropertyIndex properyType = (PropertyIndex)propertyData;

            switch (properyType)
            {

                case PropertyIndex.TemplateName:
                    {
                        (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateName = value;
                        break;
                    }

                case PropertyIndex.TemplateLibraryPath:
                    {
                        (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateLibraryPath = value;
                        break;
                    }

                case PropertyIndex.TemplateXMLFragment:
                    {
                        (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateXMLFragment = value;
                        break;
                    }
            }

            return;
        }

        /// <summary>
        /// Returns TemplateUpdate or TemplateIsImperial, depending on the index. Any other index
        /// gives false.
        /// </summary>
        static private bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
			bool item = false;
			
            PropertyIndex properyType = (PropertyIndex)propertyData;
            switch (properyType)
            {
                case PropertyIndex.TemplateUpdate:
                    {
                        item = (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateUpdate;
                        break;
                    }
                case PropertyIndex.TemplateIsImperial:
                    {
                        item = (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateIsImperial;
                        break;
                    }
            }

            return item;
        }

        /// <summary>
        /// Writes value into TemplateUpdate or TemplateIsImperial. Any other index changes nothing.
        /// </summary>
        static private void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            PropertyIndex properyType = (PropertyIndex)propertyData;
            switch (properyType)
            {
                case PropertyIndex.TemplateUpdate:
                    {
                        (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateUpdate = value;
                        break;
                    }
                case PropertyIndex.TemplateIsImperial:
                    {
                        (instanceData as DTMMeshByDTMEntityTemplateRule).TemplateIsImperial = value;
                        break;
                    }
            }
        }

        /// <summary>
        /// Returns TargetDTMMeshComponentHolder only when three conditions hold: the instance is a
        /// DTMMeshByDTMEntityTemplateRule, the relationship class name matches exactly, and the
        /// direction is Forward. Every other combination returns null.
        /// </summary>
        static private IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            DTMMeshByDTMEntityTemplateRule item = instance as DTMMeshByDTMEntityTemplateRule;

            if (null != item)
            {

                // The string comparison is exact and case-sensitive. ECDTMMeshComponentBinder
                // matches the same name for the component's end of the relationship.
                if (relation.RelationshipClass.Name == "DTMMeshComponent__DTMMeshByDTMEntityTemplateRule")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return item.TargetDTMMeshComponentHolder;
                    }   
                }

            }

            return null;
        }

        /// <summary>
        /// Counterpart of GetObjectHolder. It stores holder in TargetDTMMeshComponentHolder under
        /// the same three conditions and otherwise does nothing, so a backward-direction call
        /// leaves the rule unchanged.
        /// </summary>
        static private void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            DTMMeshByDTMEntityTemplateRule item = instance as DTMMeshByDTMEntityTemplateRule;

            if (null != item)
            {

                if (relation.RelationshipClass.Name == "DTMMeshComponent__DTMMeshByDTMEntityTemplateRule")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        item.TargetDTMMeshComponentHolder = holder;
                    }
                }

            }
        }

        #endregion
    }
}
