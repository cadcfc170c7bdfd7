/*
 * Defines the abstract EC class for DTMEntitySourceRule, built on ECDTMEntityRuleBinder.Class,
 * with two long properties. The definition is built and cached on the first Class access. Its
 * single long get/set pair dispatches on the PropertyIndex stored with each property, and only
 * UserTag can be written.
 */
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDTMEntitySourceRuleBinder

        {
        private const string CLASS_DTMEntitySourceRule = "DTMEntitySourceRule";

        private const string PROP_UserTagRange = "DTMEntitySourceRule_UserTagRange";
        private const string PROP_UserTag = "DTMEntitySourceRule_UserTag";

        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // It is built once; later gets return the cached m_class.
                if (null == m_class)
                    {
                    // Evaluating ECDTMEntityRuleBinder.Class builds that class first if needed.
                    // Being abstract, the definition takes no factory.
                    m_class = ModelLightweightClass.CreateAbstract<DTMEntitySourceRule>(CLASS_DTMEntitySourceRule,
                                                                                            ECDTMEntityRuleBinder.Class);
                    LightweightInt64Type longType =
                        new LightweightInt64Type(GetLongHandler, SetLongHandler);

                    LightweightProperty prop;
                    prop = new LightweightProperty(PROP_UserTagRange, longType, PropertyIndex.UserTagRange);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_UserTag, longType, PropertyIndex.UserTag);
                    m_class.Add(prop);
                    }

                return m_class;
                }
            }

        /// <summary>
        /// Only UserTag is stored; writes to UserTagRange or to an instance of another type are
        /// dropped silently.
        /// </summary>
        private static void SetLongHandler(object instanceData, object propertyData, int arrayIndex,
                                           IECPropertyValue propVal, long value)
            {
            DTMEntitySourceRule dtmEntity = instanceData as DTMEntitySourceRule;
            if (null != dtmEntity)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.UserTag:
                        dtmEntity.UserTag = value;
                        break;
                    }
                }
            }

        /// <summary>
        /// Reads UserTagRange or UserTag. Any other index, or an instance that is not a
        /// DTMEntitySourceRule, gives 0.
        /// </summary>
        private static long GetLongHandler(object instanceData, object propertyData, int arrayIndex,
                                           IECPropertyValue propVal)
            {
            DTMEntitySourceRule dtmEntity = instanceData as DTMEntitySourceRule;
            if (null != dtmEntity)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.UserTagRange:
                        // UserTagRange is cast explicitly to long to fit the Int64 property type.
                        return (long)dtmEntity.UserTagRange;

                    case PropertyIndex.UserTag:
                        return dtmEntity.UserTag;
                    }
                }
            return 0;
            }

        /// <summary>
        /// Tags kept with each property and cast back in the handlers; a new tag needs a case in
        /// both handlers.
        /// </summary>
        private enum PropertyIndex : int
            {
            UserTagRange = 0,
            UserTag = 1,
            }
        }
    }
