/*
 * Exposes PointControl objects to the EC lightweight property system by building one cached
 * ModelLightweightClass on top of the base corridor element class. It registers Boolean, integer,
 * double, string and option properties, each sharing one type object per value kind. Every
 * delegate casts the instance data to PointControl and switches on the PropertyIndex tag stored
 * with the property to choose a field. Several setters write through ECBinder-prefixed members
 * while the getters read the plain members. A unit-conversion delegate rescales lengths, and the
 * object-holder delegates link the control to its parent corridor rule. Class must be read before
 * any delegate can run.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.XML;

using Bentley.DgnPlatformNET;
using Bentley.TerrainModelNET;

using Bentley.Exceptions;
using Bentley.RalmeNo;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
    public class ECPointControlBinder
    {
        /// <summary>
        /// Tags stored as property data on each LightweightProperty. Every delegate in this class
        /// switches on the tag rather than on the property name, so each property must be added
        /// with its own distinct tag.
        /// </summary>
        private enum PropertyIndex
        {
            Enabled,
            Priority,
            PointName,
            Description,
            ControlType,
            Mode,
            HorizontalStartOffset,
            HorizontalStopOffset,
            VerticalStartOffset,
            VerticalStopOffset,
            FeatureDefinitionRange,
            ReferencePoint,
            Elevation,
            Grade,
            UseAsSecondaryAlignment,
            ChangedToDisabled,
            CenterCantName,
            LeftCantName,
            RightCantName,
        };

        /// <summary>
        /// The ECSchema class
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Private constructor: the binder is used only through its static members.
        /// </summary>
        private ECPointControlBinder()
        {
        }

        /// <summary>
        /// The lightweight class describing point controls, created on first use.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // Built once; reading ECBaseCorridorElementBinder.Class here builds the base class
                // first if needed, and PointControl.Create is given as the instance factory.
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create(CLASS_PointControl, ECBaseCorridorElementBinder.Class, PointControl.Create);
                    // Marks the class as a graphic attribute through ECHelpers before any property
                    // is added.
                    ECHelpers.SetClassIsGraphicAttribute(m_class);

                    //////////////////////////////////////////////////////////////
                    ///Bools
                    LightweightBooleanType boolType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    // A single Boolean type carries all three flags; the tag passed with each
                    // property is what the shared delegates switch on.
                    m_class.Add(new LightweightProperty(PROP_PointControl_Enabled, boolType, PropertyIndex.Enabled));
                    m_class.Add(new LightweightProperty(PROP_PointControl_UseAsSecondaryAlignment, boolType, PropertyIndex.UseAsSecondaryAlignment));
                    m_class.Add(new LightweightProperty(PROP_PointControl_ChangedToDisabled, boolType, PropertyIndex.ChangedToDisabled));

                    //////////////////////////////////////////////////////////////
                    ///Ints
                    LightweightInt32Type intType = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                    // Priority and ControlType share one integer type and are told apart by tag.
                    m_class.Add(new LightweightProperty(PROP_PointControl_Priority, intType, PropertyIndex.Priority));
                    m_class.Add(new LightweightProperty(PROP_PointControl_ControlType, intType, PropertyIndex.ControlType));

                    //////////////////////////////////////////////////////////////
                    ///Doubles
                    LightweightDoubleType doubleType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    // Seven double properties share one type and delegate pair. Only the two
                    // horizontal offsets, the two vertical offsets and Elevation are rescaled by
                    // ConvertUnits.
                    m_class.Add(new LightweightProperty(PROP_PointControl_HorizontalStartOffset, doubleType, PropertyIndex.HorizontalStartOffset));
                    m_class.Add(new LightweightProperty(PROP_PointControl_HorizontalStopOffset, doubleType, PropertyIndex.HorizontalStopOffset));
                    m_class.Add(new LightweightProperty(PROP_PointControl_VerticalStartOffset, doubleType, PropertyIndex.VerticalStartOffset));
                    m_class.Add(new LightweightProperty(PROP_PointControl_VerticalStopOffset, doubleType, PropertyIndex.VerticalStopOffset));
                    m_class.Add(new LightweightProperty(PROP_PointControl_FeatureDefinitionRange, doubleType, PropertyIndex.FeatureDefinitionRange));
                    m_class.Add(new LightweightProperty(PROP_PointControl_Elevation, doubleType, PropertyIndex.Elevation));
                    m_class.Add(new LightweightProperty(PROP_PointControl_Grade, doubleType, PropertyIndex.Grade));

                    //////////////////////////////////////////////////////////////
                    ///Strings
                    LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    m_class.Add(new LightweightProperty(PROP_PointControl_PointName, stringType, PropertyIndex.PointName));
                    m_class.Add(new LightweightProperty(PROP_PointControl_CenterCantName, stringType, PropertyIndex.CenterCantName));
                    m_class.Add(new LightweightProperty(PROP_PointControl_LeftCantName, stringType, PropertyIndex.LeftCantName));
                    m_class.Add(new LightweightProperty(PROP_PointControl_RightCantName, stringType, PropertyIndex.RightCantName));
                    // Description is built into a local first so that ECHelpers can flag it to be
                    // ignored in snapshots before it is added; no other string property gets that
                    // flag.
                    IECProperty prop = new LightweightProperty(PROP_PointControl_Description, stringType, PropertyIndex.Description);
                    ECHelpers.SetPropertyIgnoreInSnapShot(prop);
                    m_class.Add(prop);
                    m_class.Add(new LightweightProperty(PROP_PointControl_ReferencePoint, stringType, PropertyIndex.ReferencePoint));

                    //////////////////////////////////////////////////////////////
                    ///Options
                    LightweightOptionType opType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    // Mode is exposed as an option value, read and written as an
                    // OptionEntryHandle.
                    m_class.Add(new LightweightProperty(PROP_PointControl_Mode, opType, PropertyIndex.Mode));

                    // Holder and unit-conversion delegates are registered last, after every
                    // property.
                    m_class.SetObjectHolderDelegates(SetObjectHolder , GetObjectHolder);
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                }

                return m_class;

            }
        }

        /// <summary>
        /// Multiplies the horizontal and vertical start and stop offsets and Elevation by the
        /// coordinate scale factor, and leaves FeatureDefinitionRange and Grade as they are. For
        /// example, a factor of 0.3048 turns an Elevation of 100 into 30.48, while a Grade of 2
        /// stays 2. Changed is returned for every call. The as cast yields null for anything that
        /// is not a PointControl, so the first line would then throw NullReferenceException.
        /// </summary>
        private static ConversionResult ConvertUnits(object instanceData, ConvertUnitsInfo conversionInfo)
        {
            (instanceData as PointControl).HorizontalStartOffset *= conversionInfo.CoordinateScaleFactor;
            (instanceData as PointControl).HorizontalStopOffset *= conversionInfo.CoordinateScaleFactor;
            (instanceData as PointControl).VerticalStartOffset *= conversionInfo.CoordinateScaleFactor;
            (instanceData as PointControl).VerticalStopOffset *= conversionInfo.CoordinateScaleFactor;
            (instanceData as PointControl).Elevation *= conversionInfo.CoordinateScaleFactor;
            return ConversionResult.Changed;
        }

        /// <summary>
        /// Reads one of the three flags by tag; any other tag reads as false.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Enabled:
                    return ((PointControl)instanceData).Enabled;
                case PropertyIndex.UseAsSecondaryAlignment:
                    return ((PointControl)instanceData).UseAsSecondaryAlignment;
                case PropertyIndex.ChangedToDisabled:
                    return ((PointControl)instanceData).ChangedToDisabled;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Enabled and UseAsSecondaryAlignment are written through ECBinderEnabled and
        /// ECBinderUseAsSecondaryAlignment, while the getter reads Enabled and
        /// UseAsSecondaryAlignment. ChangedToDisabled is written directly. Keep this pairing when
        /// editing a case, since the get and set paths use different members.
        /// </summary>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Enabled:
                    ((PointControl)instanceData).ECBinderEnabled = value ;
                    break;
                case PropertyIndex.UseAsSecondaryAlignment:
                    ((PointControl)instanceData).ECBinderUseAsSecondaryAlignment = value;
                    break;
                case PropertyIndex.ChangedToDisabled:
                    ((PointControl)instanceData).ChangedToDisabled = value;
                    break;
            }
        }

        /// <summary>
        /// Returns Priority, or ControlType as its integer. Any other tag reads as -1, unlike the
        /// 0.0 and empty-string defaults of the other getters.
        /// </summary>
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Priority:
                    return ((PointControl)instanceData).Priority;
                case PropertyIndex.ControlType:
                    return (int)((PointControl)instanceData).ControlType;
                default:
                    return -1;
            }
        }

        /// <summary>
        /// ControlType is written through ECBinderControlType, with the integer cast to
        /// PointControlType; Priority is set directly, and unmatched tags are ignored.
        /// </summary>
        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Priority:
                    ((PointControl)instanceData).Priority = value;
                    break;
                case PropertyIndex.ControlType:
                    ((PointControl)instanceData).ECBinderControlType = (PointControlType)value;
                    break;
            }
        }

        /// <summary>
        /// Reads the double field for the tag; unmatched tags read as 0.0.
        /// </summary>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.HorizontalStartOffset:
                    return ((PointControl)instanceData).HorizontalStartOffset;
                case PropertyIndex.HorizontalStopOffset:
                    return ((PointControl)instanceData).HorizontalStopOffset;
                case PropertyIndex.VerticalStartOffset:
                    return ((PointControl)instanceData).VerticalStartOffset;
                case PropertyIndex.VerticalStopOffset:
                    return ((PointControl)instanceData).VerticalStopOffset;
                case PropertyIndex.FeatureDefinitionRange:
                    return ((PointControl)instanceData).FeatureDefinitionRange;
                case PropertyIndex.Elevation:
                    return ((PointControl)instanceData).Elevation;
                case PropertyIndex.Grade:
                    return ((PointControl)instanceData).Grade;
                default:
                    return 0.0;
            }
        }

        /// <summary>
        /// Each double is written directly to the property of the same name; unmatched tags leave
        /// the instance unchanged.
        /// </summary>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.HorizontalStartOffset:
                    ((PointControl)instanceData).HorizontalStartOffset = value;
                    break;
                case PropertyIndex.HorizontalStopOffset:
                    ((PointControl)instanceData).HorizontalStopOffset = value;
                    break;
                case PropertyIndex.VerticalStartOffset:
                    ((PointControl)instanceData).VerticalStartOffset = value;
                    break;
                case PropertyIndex.VerticalStopOffset:
                    ((PointControl)instanceData).VerticalStopOffset = value;
                    break;
                case PropertyIndex.FeatureDefinitionRange:
                    ((PointControl)instanceData).FeatureDefinitionRange = value;
                    break;
                case PropertyIndex.Elevation:
                    ((PointControl)instanceData).Elevation = value;
                    break;
                case PropertyIndex.Grade:
                    ((PointControl)instanceData).Grade = value;
                    break;
            }
        }

        /// <summary>
        /// The ReferencePoint tag maps to SuperelevationReferencePoint, not to a member named
        /// ReferencePoint. Unmatched tags read as an empty string.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.PointName:
                    return ((PointControl)instanceData).PointName;
                case PropertyIndex.Description:
                    return ((PointControl)instanceData).Description;
                case PropertyIndex.ReferencePoint:
                    return (((PointControl)instanceData).SuperelevationReferencePoint);
                case PropertyIndex.CenterCantName:
                    return (((PointControl)instanceData).CenterCantName);
                case PropertyIndex.LeftCantName:
                    return (((PointControl)instanceData).LeftCantName);
                case PropertyIndex.RightCantName:
                    return (((PointControl)instanceData).RightCantName);
                default:
                    return "";
            }
        }

        /// <summary>
        /// ReferencePoint is written through ECBinderSuperelevationReferencePoint while the getter
        /// reads SuperelevationReferencePoint; every other string is set directly.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.PointName:
                    ((PointControl)instanceData).PointName = value;
                    break;
                case PropertyIndex.Description:
                    ((PointControl)instanceData).Description = value;
                    break;
                case PropertyIndex.ReferencePoint:
                    ((PointControl)instanceData).ECBinderSuperelevationReferencePoint = value;
                    break;
                case PropertyIndex.CenterCantName:
                    ((PointControl)instanceData).CenterCantName = value;
                    break;
                case PropertyIndex.LeftCantName:
                    ((PointControl)instanceData).LeftCantName = value;
                    break;
                case PropertyIndex.RightCantName:
                    ((PointControl)instanceData).RightCantName = value;
                    break;
            }
        }

        /// <summary>
        /// Hands back the OptionEntryHandle held by the control's Mode entry. For any other tag the
        /// out parameter is set to null, so every path assigns it as C# requires.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Mode:
                    OptionEntry<PointControlMode> op = ((PointControl)instanceData).Mode;
                    optionEntryHandle = op.OptionEntryHandle;
                    break;
                default:
                    optionEntryHandle = null;
                    break;
            }
        }

        /// <summary>
        /// Wraps the incoming handle in a new OptionEntry&lt;PointControlMode&gt; and stores it
        /// through ECBinderMode; other tags are ignored.
        /// </summary>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Mode:
                    ((PointControl)instanceData).ECBinderMode = new OptionEntry<PointControlMode>(value);
                    break;
            }
        }

        /// <summary>
        /// Returns CorridorRuleHolder only for the BaseCorridorRule__PointControl relationship seen
        /// from the Backward, child side; any other relationship or direction yields null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objHolder = null;
            if (relation.RelationshipClass.Name == "BaseCorridorRule__PointControl")
            {
                // child side
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                {
                    return ((PointControl)instance).CorridorRuleHolder;
                }
            }
            return objHolder;
        }
        /// <summary>
        /// Stores the holder in CorridorRuleHolder under the same relationship and direction test
        /// as GetObjectHolder; other cases are ignored.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "BaseCorridorRule__PointControl")
            {
                // child side
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                {
                    ((PointControl)instance).CorridorRuleHolder = holder;
                }
            }
        }   



        #region Private Constants
        /// <summary>
        /// Names given to the class and its properties when the class is built. The delegates here
        /// match on tags, not on these names.
        /// </summary>
        private const string CLASS_PointControl = "PointControl";
        private const string PROP_PointControl_Enabled = "PointControl_Enabled";
        private const string PROP_PointControl_Priority = "PointControl_Priority";
        private const string PROP_PointControl_PointName = "PointControl_PointName";
        private const string PROP_PointControl_Description = "PointControl_Description";
        private const string PROP_PointControl_ControlType = "PointControl_ControlType";
        private const string PROP_PointControl_Mode = "PointControl_Mode";
        private const string PROP_PointControl_HorizontalStartOffset = "PointControl_HorizontalStartOffset";
        private const string PROP_PointControl_HorizontalStopOffset = "PointControl_HorizontalStopOffset";
        private const string PROP_PointControl_VerticalStartOffset = "PointControl_VerticalStartOffset";
        private const string PROP_PointControl_VerticalStopOffset = "PointControl_VerticalStopOffset";
        private const string PROP_PointControl_FeatureDefinitionRange = "PointControl_FeatureDefinitionRange";
        private const string PROP_PointControl_ReferencePoint = "PointControl_ReferencePoint";
        private const string PROP_PointControl_Elevation = "PointControl_Elevation";
        private const string PROP_PointControl_Grade = "PointControl_Grade";
        private const string PROP_PointControl_UseAsSecondaryAlignment = "PointControl_UseAsSecondaryAlignment";
        private const string PROP_PointControl_ChangedToDisabled = "PointControl_ChangedToDisabled";
        private const string PROP_PointControl_CenterCantName = "PointControl_CenterCantName";
        private const string PROP_PointControl_LeftCantName = "PointControl_LeftCantName";
        private const string PROP_PointControl_RightCantName = "PointControl_RightCantName";
        #endregion
    }
}
