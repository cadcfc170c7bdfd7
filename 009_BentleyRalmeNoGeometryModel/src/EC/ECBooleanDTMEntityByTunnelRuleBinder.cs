/*
 * Exposes the DTMFeaturedIds collection of BooleanDTMEntityByTunnelRule as a single string-array
 * property on a lightweight class based on BooleanBySurfaceRule. The Class getter builds a
 * LightweightArrayType on first read from static delegates for element get and set, count, fixed
 * size, remove-at and clear. Each delegate casts the instance data back to the rule and checks
 * that the property data is the dtmFeaturedId index before using the list. Elements travel as
 * strings: reads call ToString on a DTMFeatureId, and writes parse the value with
 * DTMFeatureId.FromString.
 */
using System;
using Bentley.RalmeNo.Model;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    class ECBooleanDTMEntityByTunnelRuleBinder
    {
        /// <summary>
        /// The value is stored as the property data of the registered property, so each delegate
        /// can check which property it is serving. dtmFeaturedId = 1 is the only member.
        /// </summary>
        private enum PropertyIndex
        {
            dtmFeaturedId = 1,
        }

        private const string CLASS_BooleanDTMEntityByTunnelRule = "BooleanDTMEntityByTunnelRule";
        private const string CLASS_BooleanDTMEntityByTunnelRule_DTMFEATUREDIDS = "BooleanDTMEntityByTunnelRule_dtmFeaturedIds";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<BooleanDTMEntityByTunnelRule>(CLASS_BooleanDTMEntityByTunnelRule, ECBooleanBySurfaceRuleBinder.Class, BooleanDTMEntityByTunnelRule.Create);
                    LightweightStringType.SetDelegate setDelegate = new LightweightStringType.SetDelegate(SetdtmFeaturedId);
                    // The element type is a string type. The count, fixed-size, remove-at and
                    // clear delegates give the array list behaviour over DTMFeaturedIds.
                    LightweightArrayType arrayType = new LightweightArrayType(
                        new LightweightStringType(GetdtmFeaturedId, setDelegate),
                        new LightweightArrayType.CountDelegate(GetdtmFeaturedIdsCountDelegate),
                        new LightweightArrayType.IsFixedSizeDelegate(dtmFeaturedIdsIsFixedSizeDelegate),
                        new LightweightArrayType.RemoveAtDelegate(dtmFeaturedIdsRemoveAtDelegate),
                        new LightweightArrayType.ClearDelegate(dtmFeaturedIdsClearDelegate));

                    m_class.Add(new LightweightProperty(CLASS_BooleanDTMEntityByTunnelRule_DTMFEATUREDIDS, arrayType, PropertyIndex.dtmFeaturedId));
                }
                return m_class;
            }
        }

        /// <summary>
        /// Returns the id at arrayIndex as a string. It returns an empty string when the index is
        /// past the end or the property data is some other index, e.g. with two ids stored, index 2
        /// yields an empty string.
        /// </summary>
        private static string GetdtmFeaturedId(object instanceData, object propertyData, int arrayIndex, ECObjects.Instance.IECPropertyValue propVal)
        {
            BooleanDTMEntityByTunnelRule curve = instanceData as BooleanDTMEntityByTunnelRule;
            if ((int)propertyData == (int)PropertyIndex.dtmFeaturedId)
            {
                if (arrayIndex < curve.DTMFeaturedIds.Count)
                    return curve.DTMFeaturedIds[arrayIndex].ToString();
                else
                    return string.Empty;
            }
            return string.Empty;
        }

        /// <summary>
        /// Adds to the list rather than assigning at arrayIndex, which is ignored. An empty value
        /// is skipped, and an id already in the list is not added again, so setting the same value
        /// twice leaves one entry.
        /// </summary>
        private static void SetdtmFeaturedId(object instanceData, object propertyData, int arrayIndex,
            ECObjects.Instance.IECPropertyValue propVal, string value)
        {
            BooleanDTMEntityByTunnelRule curve = instanceData as BooleanDTMEntityByTunnelRule;
            if ((int)propertyData == (int)PropertyIndex.dtmFeaturedId)
            {
                if (value != string.Empty)
                {
                    DTMFeatureId dtmFeaturedId = DTMFeatureId.FromString(value);
                    if (!curve.DTMFeaturedIds.Contains(dtmFeaturedId))
                    {
                        curve.DTMFeaturedIds.Add(dtmFeaturedId);
                    }
                }
            }
        }

        /// <summary>
        /// Empties the whole list. It returns with no effect when the instance data is not a
        /// BooleanDTMEntityByTunnelRule.
        /// </summary>
        private static void dtmFeaturedIdsClearDelegate(object instanceData, object propertyData, int unused, ECObjects.Instance.IECPropertyValue propVal)
        {
            BooleanDTMEntityByTunnelRule curve = instanceData as BooleanDTMEntityByTunnelRule;
            if (curve == null) return;

            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
                curve.DTMFeaturedIds.Clear();
        }

        private static void dtmFeaturedIdsRemoveAtDelegate(object instanceData, object propertyData, int index, ECObjects.Instance.IECPropertyValue propVal)
        {
            BooleanDTMEntityByTunnelRule curve = instanceData as BooleanDTMEntityByTunnelRule;
            if (curve == null) return;

            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
            {
                // An index outside 0..Count-1 is ignored instead of throwing.
                if (index >= 0 && index < curve.DTMFeaturedIds.Count)
                    curve.DTMFeaturedIds.RemoveAt(index);
            }
        }

        /// <summary>
        /// Reports the array as growable, which matches the setter appending new ids.
        /// </summary>
        private static bool dtmFeaturedIdsIsFixedSizeDelegate(object instanceData, object propertyData, int unused, ECObjects.Instance.IECPropertyValue propVal)
        {
            return false;
        }

        /// <summary>
        /// Returns the number of stored ids, or 0 for any other property data.
        /// </summary>
        private static int GetdtmFeaturedIdsCountDelegate(object instanceData, object propertyData, int unused, ECObjects.Instance.IECPropertyValue propVal)
        {
            BooleanDTMEntityByTunnelRule curve = instanceData as BooleanDTMEntityByTunnelRule;
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
                return curve.DTMFeaturedIds.Count;

            return 0;
        }
    }
}
