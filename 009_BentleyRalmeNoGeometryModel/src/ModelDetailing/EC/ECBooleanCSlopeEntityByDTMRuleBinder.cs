/*
 * Registers the BooleanCSlopeEntityByDTMRule lightweight EC class, parented on
 * ECBooleanBySurfaceRuleBinder's class. It exposes the rule's DTMFeaturedIds list as a
 * variable-size string array property. Each element is read by converting a DTMFeatureId with
 * ToString and written by parsing a string with DTMFeatureId.FromString. The count, remove-at and
 * clear delegates act directly on the same list. Every delegate checks that propertyData is
 * PropertyIndex.dtmFeaturedId, which the property carries, before touching the instance.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.DomainModel;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.LinearGeometry.Regression.EC;

using Bentley.RalmeNo.Objects;
using Bentley.Civil;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;

using Bentley.TerrainModelNET;
using System.Windows.Forms;
using Bentley.RalmeNo.GeometryModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
    [SuppressMessage("Microsoft.Performance", "CA1812", Justification = "Instantiated using reflection dynamically.")]
    internal class ECBooleanCSlopeEntityByDTMRuleBinder
    {
        private const string CLASS_BooleanCSlopeEntityByDTMRule = "BooleanCSlopeEntityByDTMRule";

        /// <summary>
        /// Name of the array property itself. It is distinct from the class name above.
        /// </summary>
        private const string CLASS_BooleanCSlopeEntityByDTMRule_DTMFEATUREDIDS = "BooleanCSlopeEntityByDTMRule_dtmFeaturedIds";
        private enum PropertyIndex
        {
            /// <summary>
            /// Starts at 1 and is passed as the property data, so every delegate sees it as
            /// propertyData.
            /// </summary>
            dtmFeaturedId = 1
        }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<BooleanCSlopeEntityByDTMRule>(CLASS_BooleanCSlopeEntityByDTMRule, ECBooleanBySurfaceRuleBinder.Class, new System.Func<BooleanCSlopeEntityByDTMRule>(BooleanCSlopeEntityByDTMRule.Create));
                    LightweightStringType.SetDelegate setdtmFeaturedIdDelegate = new LightweightStringType.SetDelegate(SetdtmFeaturedId);
                    LightweightStringType.ValueDelegate getdtmFeaturedIdDelegate = new LightweightStringType.ValueDelegate(GetdtmFeaturedId);
                    LightweightStringType dtmFeaturedIdArrayType = new LightweightStringType(getdtmFeaturedIdDelegate, setdtmFeaturedIdDelegate);
                    // The string element type plus the count, fixed-size, remove-at and clear
                    // delegates together make the array property. Element reads and writes go
                    // through the string delegates.
                    LightweightArrayType arrayType = new LightweightArrayType(dtmFeaturedIdArrayType,
                        new LightweightArrayType.CountDelegate(GetdtmFeaturedIdsCount),
                        new LightweightArrayType.IsFixedSizeDelegate(dtmFeaturedIdsIsFixedSize),
                        new LightweightArrayType.RemoveAtDelegate(dtmFeaturedIdsRemoveAt),
                        new LightweightArrayType.ClearDelegate(dtmFeaturedIdsClear));
                    m_class.Add(new LightweightProperty(CLASS_BooleanCSlopeEntityByDTMRule_DTMFEATUREDIDS, arrayType, PropertyIndex.dtmFeaturedId));
                }

                return m_class;
            }
        }

        #region Delegates

        private static string GetdtmFeaturedId(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            BooleanCSlopeEntityByDTMRule csObject = instanceData as BooleanCSlopeEntityByDTMRule;
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
            {
                // Only the upper bound is checked, and out-of-range indexes read as an empty
                // string. With three ids, index 3 gives an empty string and index 1 gives the
                // second id's text.
                if (arrayIndex < csObject.DTMFeaturedIds.Count)
                    return csObject.DTMFeaturedIds[arrayIndex].ToString();
                else
                    return string.Empty;
            }

            return string.Empty;
        }

        private static void SetdtmFeaturedId(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            BooleanCSlopeEntityByDTMRule csObject = instanceData as BooleanCSlopeEntityByDTMRule;
            // arrayIndex is not used. A set appends the parsed id rather than replacing the
            // element at that position.
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
            {
                // An empty value is ignored, and an id already in the list is not added again.
                // Setting the same id twice therefore leaves one entry.
                if (value != string.Empty)
                {
                    DTMFeatureId id = DTMFeatureId.FromString(value);
                    if (!csObject.DTMFeaturedIds.Contains(id))
                        csObject.DTMFeaturedIds.Add(id);
                }
            }
        }

        /// <summary>
        /// Gives the live list length for this property and 0 for any other index.
        /// </summary>
        private static int GetdtmFeaturedIdsCount(object instanceData, object propertyData, int unused, IECPropertyValue propVal)
        {
            BooleanCSlopeEntityByDTMRule csObject = instanceData as BooleanCSlopeEntityByDTMRule;
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
                return csObject.DTMFeaturedIds.Count;

            return 0;
        }

        /// <summary>
        /// The list has a variable size, so ids can be removed and cleared.
        /// </summary>
        private static bool dtmFeaturedIdsIsFixedSize(object instanceData, object propertyData, int unused, IECPropertyValue propVal)
        {
            return false;
        }

        /// <summary>
        /// Removes the element at the given position through the list's RemoveAt.
        /// </summary>
        private static void dtmFeaturedIdsRemoveAt(object instanceData, object propertyData, int index, IECPropertyValue propVal)
        {
            BooleanCSlopeEntityByDTMRule csObject = instanceData as BooleanCSlopeEntityByDTMRule;
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
                csObject.DTMFeaturedIds.RemoveAt(index);
        }

        /// <summary>
        /// Empties the whole id list.
        /// </summary>
        private static void dtmFeaturedIdsClear(object instanceData, object propertyData, int unused, IECPropertyValue propVal)
        {
            BooleanCSlopeEntityByDTMRule csObject = instanceData as BooleanCSlopeEntityByDTMRule;
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
                csObject.DTMFeaturedIds.Clear();
        }

        #endregion Delegates
    }
}
