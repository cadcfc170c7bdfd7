/*
 * Registers SpeedTable as a lightweight class based on the named-entity-referenced class, with a
 * boolean IsCalculated property, two string properties and three list relationships. One string
 * type is shared by XmlFragment and SpeedLimits, and its delegates pick the SpeedTable member from
 * the PropertyIndex in the property data. The forward ends of SpeedTable__SpeedSection,
 * SpeedTable__SpeedLimit and SpeedTable__SpeedColumn map to the three lists of the table.
 * ECSpeedSectionBinder handles the backward end of the first. Dirty checking rests on a snapshot
 * of the table's TouchCount alone.
 */
using System.Collections;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECSpeedTableBinder
    {
        private static ModelLightweightClass m_class;
        private const string CLASS_SpeedTable = "SpeedTable";
        private const string PROP_SpeedTable_IsCalculated = "IsCalculated";
        private const string PROP_XmlFragment = "XmlFragment";
        private const string PROP_SpeedLimits = "SpeedLimits";
        /// <summary>
        /// The constructor is private, so the binder is reached only through its static Class
        /// property.
        /// </summary>
        private ECSpeedTableBinder() { }
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<SpeedTable>(CLASS_SpeedTable,
                                ECClassBinder<ECNamedEntityReferencedBinder>.Class, SpeedTable.Create);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                    // These are the dirty-checking callbacks. CopyContent and Dispose have empty
                    // bodies, so change detection and restore rest on SnapShot alone.
                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);
                    LightweightBooleanType isCalculatedPropType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    m_class.Add(new LightweightProperty(PROP_SpeedTable_IsCalculated, isCalculatedPropType, PropertyIndex.IsCalculated));
                    // One string type instance serves both string properties. The PropertyIndex
                    // registered with each property tells the delegates which one is being read or
                    // written.
                    LightweightStringType valueType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    m_class.Add(new LightweightProperty(PROP_XmlFragment, valueType, PropertyIndex.XmlFragment));
                    m_class.Add(new LightweightProperty(PROP_SpeedLimits, valueType, PropertyIndex.SpeedLimits));
                }
                return m_class;
            }
        }

        /// <summary>
        /// The values are stored as property data: IsCalculated 0, XmlFragment 1, SpeedLimits 2.
        /// </summary>
        private enum PropertyIndex
        {
            IsCalculated = 0,
            XmlFragment = 1,
            SpeedLimits = 2
        }

        /// <summary>
        /// Returns IsCalculated for index 0. Any other index gives false.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            SpeedTable speedTable = instanceData as SpeedTable;
            if ((int)propertyData == (int)PropertyIndex.IsCalculated)
                return speedTable.IsCalculated;
            else
                return false;
        }

        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            SpeedTable speedTable = instanceData as SpeedTable;
            if ((int)propertyData == (int)PropertyIndex.IsCalculated)
                speedTable.IsCalculated = value;
        }
        /// <summary>
        /// Unlike the boolean delegates and the string setter, this checks the type first. It
        /// returns an empty string when the instance data is not a SpeedTable. XmlFragment and
        /// SpeedLimitsText are returned as stored.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            if (!(instanceData is SpeedTable))
                return string.Empty;
            SpeedTable speedTable = instanceData as SpeedTable;
            if ((int)propertyData == (int)PropertyIndex.XmlFragment)
                return speedTable.XmlFragment;
            else if ((int)propertyData == (int)PropertyIndex.SpeedLimits)
                return speedTable.SpeedLimitsText;
            else
                return string.Empty;
        }
        /// <summary>
        /// The SpeedLimits property maps to SpeedLimitsText. Indices other than 1 and 2 are
        /// ignored.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            SpeedTable speedTable = instanceData as SpeedTable;
            if ((int)propertyData == (int)PropertyIndex.XmlFragment)
                speedTable.XmlFragment = value;
            else if ((int)propertyData == (int)PropertyIndex.SpeedLimits)
                speedTable.SpeedLimitsText = value;
        }
        /// <summary>
        /// Returns a list by relationship name for the forward direction, e.g.
        /// SpeedTable__SpeedLimit gives SpeedLimitList. The backward direction, an unknown name or
        /// a non-SpeedTable instance gives null.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            IList rslt = null;
            SpeedTable speedTable = instance as SpeedTable;
            if (speedTable != null)
            {
                string relName = relation.RelationshipClass.Name;
                if (relName == "SpeedTable__SpeedSection")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        rslt = speedTable.SpeedSectionList;
                }
                else if (relName == "SpeedTable__SpeedLimit")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        rslt = speedTable.SpeedLimitList;
                }
                else if (relName == "SpeedTable__SpeedColumn")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        rslt = speedTable.SpeedColumnList;
                }

            }
            return rslt;
        }
        /// <summary>
        /// Replaces the matching list with the given one under the same name and direction rules as
        /// GetObjectList.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            SpeedTable speedTable = instance as SpeedTable;
            if (speedTable != null)
            {
                string relName = relation.RelationshipClass.Name;
                if (relName == "SpeedTable__SpeedSection")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        speedTable.SpeedSectionList = list;
                }
                else if (relName == "SpeedTable__SpeedLimit")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        speedTable.SpeedLimitList = list;
                }
                else if (relName == "SpeedTable__SpeedColumn")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        speedTable.SpeedColumnList = list;
                }
            }
        }
        /// <summary>
        /// Records only TouchCount at capture time.
        /// </summary>
        private class SnapShot : ObjectSnapShot
        {
            private int m_touchCount;
            public SnapShot(SpeedTable ent)
            {
                this.m_touchCount = ent.TouchCount;
            }
            /// <summary>
            /// Any change in TouchCount, e.g. 3 captured and 4 now, reports the table as changed.
            /// Edits that leave TouchCount as it was are not detected by this comparison.
            /// </summary>
            public override bool IsDifferent(object obj)
            {
                SpeedTable speedTable = (SpeedTable)obj;
                return ((this.m_touchCount == speedTable.TouchCount) ? false : true);
            }
            /// <summary>
            /// Restores only the counter, not the lists or properties.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
            {
                SpeedTable speedTable = (SpeedTable)obj;
                speedTable.TouchCount = this.m_touchCount;
            }
        }
        /// <summary>
        /// The cast is direct, so obj must be a SpeedTable or the call throws.
        /// </summary>
        private static ObjectSnapShot GetSnapShot(object obj)
        {
            return new SnapShot((SpeedTable)obj);
        }

        private static void CopyContent(object targetObject, object sourceObject)
        {
        }
        private static void Dispose(object obj)
        {
        }


    }
}
