/*
 * Lazily builds the lightweight EC class for ProfilePointByPlanDefinitionPositionRule on top of
 * ECBasePnt2dHorizontalRuleBinder.Class. It registers eight properties: a PositionType option, a
 * UserPoint point, a UserPointFixed flag, four Int32 values and a SegmentTag string. Each property
 * is registered with a PropertyIndex value that reaches the matching static accessor as
 * propertyData, where a switch selects the field on the rule instance. SegmentTag is held as a
 * GeometryTag and converted to and from text in the string accessors. A separate null check lets a
 * missing tag read as null.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using ECObjectsv3 = Bentley.ECObjects;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.TerrainModel.ImportExport;

using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfilePointByPlanDefinitionPositionRuleBinder
    {
        // --- The lightweight class
        private const string                CLASS_ProfilePointByPlanDefinitionPositionRule = "ProfilePointByPlanDefinitionPositionRule";
        /// <summary>
        /// Null until the first read of Class builds the class; every later read returns this
        /// cached instance.
        /// </summary>
        private static ModelLightweightClass m_class;
        public  static ModelLightweightClass Class
        {
            get
                {
                if (null == m_class)
                    {
                    // Properties are added only inside this first-time branch, so each one is
                    // registered once on the shared class.
                    m_class = ModelLightweightClass.Create<ProfilePointByPlanDefinitionPositionRule> (CLASS_ProfilePointByPlanDefinitionPositionRule, ECBasePnt2dHorizontalRuleBinder.Class, ProfilePointByPlanDefinitionPositionRule.Create);

                    // --- Add the properties

                    // Option
                    {
                    // Maps the rule's PositionTypeOption entry of SnapPositionType to and from an
                    // OptionEntryHandle through the public option accessors below.
                    LightweightOptionType lightweightType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    ECObjectsv3.Lightweight.LightweightProperty lwProperty     = new ECObjectsv3.Lightweight.LightweightProperty
                                                                                            (PROP_ProfilePointByPlanDefinitionPositionRule_PositionType, lightweightType, (int)PropertyIndex.PositionType);
                    m_class.Add (lwProperty);
                    }

                    // DPoint3d
                    {
                    // Its accessors ignore propertyData and always read or write UserPoint, which
                    // is the only point property registered.
                    ECObjectsv3.Lightweight.LightweightDPoint3dType  lightweightType = new ECObjectsv3.Lightweight.LightweightDPoint3dType (GetPoint3dDelegate, SetPoint3dDelegate);
                    ECObjectsv3.Lightweight.LightweightProperty lwProperty     = new ECObjectsv3.Lightweight.LightweightProperty ( PROP_ProfilePointByPlanDefinitionPositionRule_UserPoint, lightweightType, (int)PropertyIndex.UserPoint);
                    m_class.Add (lwProperty);
                    }

                    // Bool
                    {
                        ECObjectsv3.Lightweight.LightweightBooleanType   lightweightType = new ECObjectsv3.Lightweight.LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate);
                    ECObjectsv3.Lightweight.LightweightProperty lwProperty     = new ECObjectsv3.Lightweight.LightweightProperty 
                                                                                            (PROP_ProfilePointByPlanDefinitionPositionRule_UserPointFixed, lightweightType, (int)PropertyIndex.UserPointFixed);
                    m_class.Add (lwProperty);
                    }

                    // Int32
                    {
                    // One Int32 type is shared by four properties: NoOfSegmentsInGeometry,
                    // SegmentIndex, KeyPointDivisor and KeyPointIndex are told apart only by the
                    // index passed with each.
                    ECObjectsv3.Lightweight.LightweightInt32Type     lightweightType = new ECObjectsv3.Lightweight.LightweightInt32Type (GetInt32Delegate, SetInt32Delegate);
                    ECObjectsv3.Lightweight.LightweightProperty lwProperty     = new ECObjectsv3.Lightweight.LightweightProperty
                                                                                            (PROP_ProfilePointByPlanDefinitionPositionRule_NoOfSegmentsInGeometry, lightweightType, (int)PropertyIndex.NoOfSegmentsInGeometry);
                    m_class.Add (lwProperty);
                    lwProperty = new ECObjectsv3.Lightweight.LightweightProperty (PROP_ProfilePointByPlanDefinitionPositionRule_SegmentIndex, lightweightType, (int)PropertyIndex.SegmentIndex);
                    m_class.Add (lwProperty);
                    lwProperty = new ECObjectsv3.Lightweight.LightweightProperty (PROP_ProfilePointByPlanDefinitionPositionRule_KeyPointDivisor, lightweightType, (int)PropertyIndex.KeyPointDivisor);
                    m_class.Add (lwProperty);
                    lwProperty = new ECObjectsv3.Lightweight.LightweightProperty (PROP_ProfilePointByPlanDefinitionPositionRule_KeyPointIndex, lightweightType, (int)PropertyIndex.KeyPointIndex);
                    m_class.Add (lwProperty);
                    }


                    // String
                    {
                    ECObjectsv3.Lightweight.LightweightStringType    lightweightType = new ECObjectsv3.Lightweight.LightweightStringType (GetStringDelegate, SetStringDelegate);
                    ECObjectsv3.Lightweight.LightweightProperty lwProperty     = new ECObjectsv3.Lightweight.LightweightProperty (PROP_ProfilePointByPlanDefinitionPositionRule_SegmentTag, lightweightType, (int)PropertyIndex.SegmentTag);
                    // The null check is attached to the string type before the property is added,
                    // so whether SegmentTag is absent is answered by IsStringNull.
                    lightweightType.IsNullDelegate = IsStringNull;
                    m_class.Add (lwProperty);
                    }
                    }

                return m_class;
                }
        }

        /// <summary>
        /// These strings are the EC property names; inside the accessors the PropertyIndex values,
        /// not these names, select the field.
        /// </summary>
        private const string PROP_ProfilePointByPlanDefinitionPositionRule_PositionType = "PositionType";
        private const string PROP_ProfilePointByPlanDefinitionPositionRule_UserPoint = "UserPoint";
        private const string PROP_ProfilePointByPlanDefinitionPositionRule_UserPointFixed = "UserPointFixed";
        private const string PROP_ProfilePointByPlanDefinitionPositionRule_NoOfSegmentsInGeometry = "NoOfSegmentsInGeometry";
        private const string PROP_ProfilePointByPlanDefinitionPositionRule_SegmentIndex = "SegmentIndex";
        private const string PROP_ProfilePointByPlanDefinitionPositionRule_SegmentTag = "SegmentTag";
        private const string PROP_ProfilePointByPlanDefinitionPositionRule_KeyPointDivisor = "KeyPointDivisor";
        private const string PROP_ProfilePointByPlanDefinitionPositionRule_KeyPointIndex = "KeyPointIndex";
        /// <summary>
        /// Values are cast to int at registration and cast back from propertyData in each accessor.
        /// SegmentTag is 7 even though it is registered after the Int32 group.
        /// </summary>
        private enum PropertyIndex
                {
                PositionType                    = 0,
                UserPoint                       = 1,
                UserPointFixed                  = 2,
                NoOfSegmentsInGeometry          = 3,
                SegmentIndex                    = 4,
                KeyPointDivisor                 = 5,
                KeyPointIndex                   = 6,
                SegmentTag                      = 7,
                };

        // --- Int32 accessors
        private static Int32 GetInt32Delegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            // instanceData must be a ProfilePointByPlanDefinitionPositionRule; any other object
            // makes the as-cast yield null and the read throw.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.NoOfSegmentsInGeometry: return (instanceData as ProfilePointByPlanDefinitionPositionRule).NoOfSegmentsInGeometry;
                case PropertyIndex.SegmentIndex:    return  (instanceData as ProfilePointByPlanDefinitionPositionRule).SegmentIndex;
                case PropertyIndex.KeyPointDivisor: return  (instanceData as ProfilePointByPlanDefinitionPositionRule).KeyPointDivisor;
                case PropertyIndex.KeyPointIndex:   return  (instanceData as ProfilePointByPlanDefinitionPositionRule).KeyPointIndex;
                }
            // Indices outside the Int32 group read as 0.
            return 0;
            }

         private static void SetInt32Delegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Int32 value)
            {
            // Stores the value as given, with no check against NoOfSegmentsInGeometry or
            // KeyPointDivisor; unmatched indices change nothing.
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.NoOfSegmentsInGeometry: (instanceData as ProfilePointByPlanDefinitionPositionRule).NoOfSegmentsInGeometry = value;  break;
                case PropertyIndex.SegmentIndex:    (instanceData as ProfilePointByPlanDefinitionPositionRule).SegmentIndex = value;  break;
                case PropertyIndex.KeyPointDivisor: (instanceData as ProfilePointByPlanDefinitionPositionRule).KeyPointDivisor = value;  break;
                case PropertyIndex.KeyPointIndex:   (instanceData as ProfilePointByPlanDefinitionPositionRule).KeyPointIndex = value;  break;
                }
            }

        // --- Bool accessors

        private static Boolean GetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            // Only UserPointFixed is a boolean here; every other index falls through and reads as
            // false.
            switch((PropertyIndex)propertyData)
            {
                case PropertyIndex.UserPointFixed: return (instanceData as ProfilePointByPlanDefinitionPositionRule).UserPointFixed;
            }

            return false;
        }

        private static void   SetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Boolean value)
        {
            // Writes UserPointFixed; any other index is ignored.
            switch((PropertyIndex)propertyData)
            {
                case PropertyIndex.UserPointFixed: (instanceData as ProfilePointByPlanDefinitionPositionRule).UserPointFixed = value;  break;
            }
        }

        // --- Option accessors
        public static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue)
            {
            // Assigned first because an out parameter needs a value on every path; indices other
            // than PositionType return null.
            optionEntryHandle = null;
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.PositionType:
                    {
                    // Reads the rule's current SnapPositionType entry and passes back only its
                    // handle.
                    OptionEntry<SnapPositionType> optionEntry = (instanceData as ProfilePointByPlanDefinitionPositionRule).PositionTypeOption;
                    optionEntryHandle = optionEntry.OptionEntryHandle;
                    break;
                    }
                }
            }

        public static void SetOptionDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.PositionType:
                    {
                    // Wraps the incoming handle in a new SnapPositionType entry and replaces
                    // PositionTypeOption with it.
                    OptionEntry<SnapPositionType> optionEntry = new OptionEntry<SnapPositionType> (value);
                    (instanceData as ProfilePointByPlanDefinitionPositionRule).PositionTypeOption = optionEntry;
                    break;
                    }
                }
            }

        // --- Point accessors
        private static void GetPoint3dDelegate (out DPoint3d point, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            // Copies X, Y and Z into a fresh DPoint3d, whatever propertyData holds.
            DPoint3d pt = (instanceData as ProfilePointByPlanDefinitionPositionRule).UserPoint;
            point = new DPoint3d (pt.X, pt.Y, pt.Z);
            }

        private static void SetPoint3dDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, ref DPoint3d value)
            {
            // The ref argument is only read; its three coordinates go into a new point, which is
            // assigned to UserPoint.
            DPoint3d pt = new DPoint3d (value.X, value.Y, value.Z);
            (instanceData as ProfilePointByPlanDefinitionPositionRule).UserPoint = pt;
            }

        // --- String accessors
        private static LWIsNullReturnValue IsStringNull (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propertyValue)
            {
            // Answers yes only when SegmentTag is null, without looking at propertyData.
            return (((instanceData as ProfilePointByPlanDefinitionPositionRule).SegmentTag == null) ? LWIsNullReturnValue.yes : LWIsNullReturnValue.no);
            }

        private static String GetStringDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            // For SegmentTag with a tag set, returns the text from GeometryTag.ToString.
            if (((PropertyIndex)propertyData == PropertyIndex.SegmentTag) && ((instanceData as ProfilePointByPlanDefinitionPositionRule).SegmentTag != null))
                return (instanceData as ProfilePointByPlanDefinitionPositionRule).SegmentTag.ToString();
            // A missing tag, or any index other than SegmentTag, yields null.
            return null;
            }

        private static void SetStringDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, String value)
        {
            // Null or empty text is ignored and leaves the existing SegmentTag in place, so
            // setting "" does not clear the tag. Other text is parsed with GeometryTag.FromString.
            if (((PropertyIndex)propertyData == PropertyIndex.SegmentTag) && (value != null) && (value.Length > 0))
                (instanceData as ProfilePointByPlanDefinitionPositionRule).SegmentTag = GeometryTag.FromString (value);
        }
    }
}
