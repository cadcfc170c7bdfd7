/*
 * Builds and caches the lightweight EC class for DTMUserTag, derived from the entity class and
 * created through DTMUserTag.Create. It has two 64-bit integer properties, DTMUserTag_TagRange and
 * DTMUserTag_NextTag. One Int64 type's handlers read and write the tag's fields. TagRange is
 * converted between long and DTMFeatureUserTagRange by a plain cast. Both handlers check that the
 * instance is a DTMUserTag before touching it.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECDTMUserTagBinder
    {
        const string CLASS_DTMUserTag = "DTMUserTag";
        /// <summary>
        /// These property names carry the class-name prefix, unlike the plain property names used
        /// by the other binders.
        /// </summary>
        const string PROP_TagRange = "DTMUserTag_TagRange";
        const string PROP_NextTag = "DTMUserTag_NextTag";

        private enum PropertyIndex
        {
            TagRange,
            NextTag
        }

        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<DTMUserTag>(CLASS_DTMUserTag, ECClassBinder<ECEntityBinder>.Class, DTMUserTag.Create);

                    LightweightInt64Type longType = new LightweightInt64Type(new LightweightInt64Type.ValueDelegate(GetLongHandler), new LightweightInt64Type.SetDelegate(SetLongHandler));

                    LightweightProperty prop;

                    prop = new LightweightProperty(PROP_TagRange, longType, ECDTMUserTagBinder.PropertyIndex.TagRange);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_NextTag, longType, ECDTMUserTagBinder.PropertyIndex.NextTag);
                    m_class.Add(prop);
                }
                return m_class;
            }
        }

        #region Lightweight Delegates
        /// <summary>
        /// Does nothing when instanceData is not a DTMUserTag or the index is unknown. TagRange
        /// gets a plain cast of value: 5 becomes (DTMFeatureUserTagRange)5, with no check that it
        /// names a defined member.
        /// </summary>
        static private void SetLongHandler(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, long value)
        {
            DTMUserTag userTag = instanceData as DTMUserTag;
            if (userTag != null)
            {
                PropertyIndex properyType = (PropertyIndex)propertyData;

                switch (properyType)
                {
                    case PropertyIndex.NextTag:
                        userTag.NextTag = value;
                        return;
                    case PropertyIndex.TagRange:
                        userTag.TagRange = (DTMFeatureUserTagRange)value;
                        return;
                }
            }
        }

        /// <summary>
        /// Returns NextTag, or TagRange cast to long. A non-DTMUserTag instance or an unknown index
        /// returns 0, which cannot be told apart from a stored 0.
        /// </summary>
        static private long GetLongHandler(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            DTMUserTag userTag = instanceData as DTMUserTag;
            if (userTag != null)
            {
                PropertyIndex properyType = (PropertyIndex)propertyData;

                switch (properyType)
                {
                    case PropertyIndex.NextTag:
                        return userTag.NextTag;
                    case PropertyIndex.TagRange:
                        return (long)userTag.TagRange;
                }
            }
            return 0;
        }
        #endregion
    }
}
