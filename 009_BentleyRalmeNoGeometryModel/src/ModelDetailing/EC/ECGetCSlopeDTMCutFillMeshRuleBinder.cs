/*
 * Registers the GetCSlopeDTMCutFillMeshRule lightweight EC class, parented on
 * ECBaseGeometricRuleBinder's class. It has one variable-size string array property over the
 * rule's DTMFeaturedIds list. Elements are read as DTMFeatureId.ToString text and written by
 * parsing with DTMFeatureId.FromString. The count, remove-at and clear delegates act on the list
 * itself. Each delegate checks for PropertyIndex.dtmFeaturedId as propertyData before using the
 * rule, and answers with an empty string or 0 otherwise.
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
    internal class ECGetCSlopeDTMCutFillMeshRuleBinder
    {
        private const string CLASS_GetCSlopeDTMCutFillMeshRule = "GetCSlopeDTMCutFillMeshRule";

        /// <summary>
        /// Property name of the id array, distinct from the class name above.
        /// </summary>
        private const string CLASS_GetCSlopeDTMCutFillMeshRulee_DTMFEATUREDIDS = "GetCSlopeDTMCutFillMeshRule_dtmFeaturedIds";
        private enum PropertyIndex
        {
            /// <summary>
            /// Passed as the array property's data, so every delegate receives it as propertyData.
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
                    m_class = ModelLightweightClass.Create<GetCSlopeDTMCutFillMeshRule>(CLASS_GetCSlopeDTMCutFillMeshRule, ECBaseGeometricRuleBinder.Class, new System.Func<GetCSlopeDTMCutFillMeshRule>(GetCSlopeDTMCutFillMeshRule.Create));
                    LightweightStringType.SetDelegate setdtmFeaturedIdDelegate = new LightweightStringType.SetDelegate(SetdtmFeaturedId);
                    LightweightStringType.ValueDelegate getdtmFeaturedIdDelegate = new LightweightStringType.ValueDelegate(GetdtmFeaturedId);
                    LightweightStringType dtmFeaturedIdArrayType = new LightweightStringType(getdtmFeaturedIdDelegate, setdtmFeaturedIdDelegate);
                    // Combines the string element type with the count, fixed-size, remove-at and
                    // clear delegates defined below.
                    LightweightArrayType arrayType = new LightweightArrayType(dtmFeaturedIdArrayType,
                        new LightweightArrayType.CountDelegate(GetdtmFeaturedIdsCount),
                        new LightweightArrayType.IsFixedSizeDelegate(dtmFeaturedIdsIsFixedSize),
                        new LightweightArrayType.RemoveAtDelegate(dtmFeaturedIdsRemoveAt),
                        new LightweightArrayType.ClearDelegate(dtmFeaturedIdsClear));
                    m_class.Add(new LightweightProperty(CLASS_GetCSlopeDTMCutFillMeshRulee_DTMFEATUREDIDS, arrayType, PropertyIndex.dtmFeaturedId));
                }

                return m_class;
            }
        }

        #region Delegates

        private static string GetdtmFeaturedId(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            GetCSlopeDTMCutFillMeshRule csObject = instanceData as GetCSlopeDTMCutFillMeshRule;
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
            {
                // Only the upper bound is guarded. With two ids, index 2 yields an empty string
                // and index 0 yields the first id's text.
                if (arrayIndex < csObject.DTMFeaturedIds.Count)
                    return csObject.DTMFeaturedIds[arrayIndex].ToString();
                else
                    return string.Empty;
            }

            return string.Empty;
        }

        private static void SetdtmFeaturedId(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            GetCSlopeDTMCutFillMeshRule csObject = instanceData as GetCSlopeDTMCutFillMeshRule;
            // The set ignores arrayIndex and appends. It never overwrites an existing element.
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
            {
                // Empty strings are skipped, and a parsed id already in the list is not added
                // twice. Ids added through this path therefore never repeat.
                if (value != string.Empty)
                {
                    DTMFeatureId id = DTMFeatureId.FromString(value);
                    if (!csObject.DTMFeaturedIds.Contains(id))
                        csObject.DTMFeaturedIds.Add(id);
                }
            }
        }

        private static int GetdtmFeaturedIdsCount(object instanceData, object propertyData, int unused, IECPropertyValue propVal)
        {
            GetCSlopeDTMCutFillMeshRule csObject = instanceData as GetCSlopeDTMCutFillMeshRule;
            // Reports the live list length, and other indexes count as 0.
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

        private static void dtmFeaturedIdsRemoveAt(object instanceData, object propertyData, int index, IECPropertyValue propVal)
        {
            GetCSlopeDTMCutFillMeshRule csObject = instanceData as GetCSlopeDTMCutFillMeshRule;
            // Passes the index straight to the list's RemoveAt.
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
                csObject.DTMFeaturedIds.RemoveAt(index);
        }

        private static void dtmFeaturedIdsClear(object instanceData, object propertyData, int unused, IECPropertyValue propVal)
        {
            GetCSlopeDTMCutFillMeshRule csObject = instanceData as GetCSlopeDTMCutFillMeshRule;
            // Removes every id from the list.
            if ((PropertyIndex)propertyData == PropertyIndex.dtmFeaturedId)
                csObject.DTMFeaturedIds.Clear();
        }

        #endregion Delegates
    }
}
