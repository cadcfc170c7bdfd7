/*
 * Builds and caches the lightweight class description for the slope-to-terrain ruled surface rule,
 * whose parent is ECBaseLinEnt3dRuleBinder.Class and whose instance factory is the rule's Create.
 * Eight option-valued properties share one option type, and one boolean property, FullRange, has
 * its own boolean type. Reads map each PropertyIndex to an option member of the rule and return
 * that entry's handle, or null when the entry is null or the read throws. Writes wrap the incoming
 * handle in a new OptionEntry typed by the member's enum, taken from the terrain model's side
 * slope enums or from SideSlopeDefinition.
 */
using Bentley.RalmeNo.Objects;
using ECRuledSurfaceBySlopeDTMRule = Bentley.RalmeNo.GeometryModel.RuledSurfaceBySlopeDTMRule;
using Bentley.TerrainModelNET;
using ModelLightweightClass = Bentley.RalmeNo.Objects.ModelLightweightClass;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public static class ECLinEnt3dBySlopeDTMRuleBinder
    {
        /// <summary>
        /// The registered class name and the instance type both refer to
        /// RuledSurfaceBySlopeDTMRule, even though the binder and constant names say LinEnt3d.
        /// </summary>
        const string CLASS_LinEnt3dBySlopeDTMRule = "RuledSurfaceBySlopeDTMRule";
        const string PROP_LinEnt3dBySlopeDTMRule_SideSlopeOption = "SlopeOption";
        const string PROP_LinEnt3dBySlopeDTMRule_CutFillOption = "CutFillOption";
        /// <summary>
        /// The Direction property is registered under the name "Side" and is backed by the rule's
        /// SideSlopeDirection member.
        /// </summary>
        const string PROP_LinEnt3dBySlopeDTMRule_Direction = "Side";
        const string PROP_LinEnt3dBySlopeDTMRule_CornerOption = "CornerOption";
        const string PROP_LinEnt3dBySlopeDTMRule_StartSlopeUpOrDown = "StartSlopeUpOrDown";
        const string PROP_LinEnt3dBySlopeDTMRule_EndSlopeUpOrDown = "EndSlopeUpOrDown";
        const string PROP_LinEnt3dBySlopeDTMRule_SlopeTransitionMethod = "SlopeTransitionMethod";
        const string PROP_LinEnt3dBySlopeDTMRule_StrokeCornerOption = "StrokeCornerOption";
        const string PROP_LinEnt3dBySlopeDTMRule_FullRange = "FullRange";

        /// <summary>
        /// Each enum value is attached as the data of one property, and the delegates compare
        /// against it. Only which value is attached matters here, not its numeric value.
        /// </summary>
        enum PropertyIndex
        {
            SlopeOption,
            CutFillOption,
            Direction,
            CornerOption,
            StartSlopeUpOrDown,
            EndSlopeUpOrDown,
            SlopeTransitionMethod,
            StrokeCornerOption,
            FullRange,
        }

        /// <summary>
        /// Stays null until the first read of Class, which builds the full property list once.
        /// </summary>
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<ECRuledSurfaceBySlopeDTMRule>(
                        CLASS_LinEnt3dBySlopeDTMRule, ECBaseLinEnt3dRuleBinder.Class,
                        ECRuledSurfaceBySlopeDTMRule.Create);

                    // A single option type serves all eight option properties, so
                    // GetOptionDelegate and SetOptionDelegate must handle every one of those
                    // indexes.
                    var optionEntryType = new Bentley.RalmeNo.Objects.LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    // The boolean type is used only by FullRange.
                    var boolType = new Bentley.ECObjects.Lightweight.LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);

                    // The EC property name "SlopeOption" maps to the rule's SideSlopeOption
                    // member.
                    var sideSlopeProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_SideSlopeOption, optionEntryType, PropertyIndex.SlopeOption);
                    m_class.Add(sideSlopeProperty);

                    var cutFillProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_CutFillOption, optionEntryType, PropertyIndex.CutFillOption);
                    m_class.Add(cutFillProperty);

                    var directionProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_Direction, optionEntryType, PropertyIndex.Direction);
                    m_class.Add(directionProperty);

                    var cornerProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_CornerOption, optionEntryType, PropertyIndex.CornerOption);
                    m_class.Add(cornerProperty);

                    // The start and end up-or-down properties have separate indexes but store the
                    // same enum type.
                    var startSlopeProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_StartSlopeUpOrDown, optionEntryType, PropertyIndex.StartSlopeUpOrDown);
                    m_class.Add(startSlopeProperty);

                    var endSlopeProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_EndSlopeUpOrDown, optionEntryType, PropertyIndex.EndSlopeUpOrDown);
                    m_class.Add(endSlopeProperty);

                    var transitionProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_SlopeTransitionMethod, optionEntryType, PropertyIndex.SlopeTransitionMethod);
                    m_class.Add(transitionProperty);

                    var strokeProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_StrokeCornerOption, optionEntryType, PropertyIndex.StrokeCornerOption);
                    m_class.Add(strokeProperty);

                    // FullRange is the only property on this class that is registered with the
                    // boolean type.
                    var fullRangeProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(
                        PROP_LinEnt3dBySlopeDTMRule_FullRange, boolType, PropertyIndex.FullRange);
                    m_class.Add(fullRangeProperty);
                }

                return m_class;
            }
        }


        /// <summary>
        /// The handle is set to null up front so that the out parameter is assigned on every path,
        /// including the catch.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            optionEntryHandle = null;
            try
            {
                switch (propertyData)
                {

                    // Each case reads one option member and copies its handle only when the entry
                    // exists, so an unset member reads as a null handle.
                    case PropertyIndex.SlopeOption:
                        {
                            var Option = (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeOption;
                            if (Option != null)
                            {
                                optionEntryHandle = Option.OptionEntryHandle;
                            }
                            break;
                        }

                    case PropertyIndex.CutFillOption:
                        {
                            var Option = (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeCutFillOption;
                            if (Option != null)
                            {
                                optionEntryHandle = Option.OptionEntryHandle;
                            }
                            break;
                        }

                    case PropertyIndex.Direction:
                        {
                            var Option = (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeDirection;
                            if (Option != null)
                            {
                                optionEntryHandle = Option.OptionEntryHandle;
                            }
                            break;
                        }

                    case PropertyIndex.CornerOption:
                        {
                            var Option = (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeCornerOption;
                            if (Option != null)
                            {
                                optionEntryHandle = Option.OptionEntryHandle;
                            }
                            break;
                        }

                    // The start and end up-or-down values live in separate members,
                    // StartUpDownOption and EndUpDownOption.
                    case PropertyIndex.StartSlopeUpOrDown:
                        {
                            var Option = (instanceData as ECRuledSurfaceBySlopeDTMRule).StartUpDownOption;
                            if (Option != null)
                            {
                                optionEntryHandle = Option.OptionEntryHandle;
                            }
                            break;
                        }

                    case PropertyIndex.EndSlopeUpOrDown:
                        {
                            var Option = (instanceData as ECRuledSurfaceBySlopeDTMRule).EndUpDownOption;
                            if (Option != null)
                            {
                                optionEntryHandle = Option.OptionEntryHandle;
                            }
                            break;
                        }

                    case PropertyIndex.SlopeTransitionMethod:
                        {
                            var Option = (instanceData as ECRuledSurfaceBySlopeDTMRule).SlopeTransitionMethod;
                            if (Option != null)
                            {
                                optionEntryHandle = Option.OptionEntryHandle;
                            }
                            break;
                        }

                    case PropertyIndex.StrokeCornerOption:
                        {
                            var Option = (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeStrokeCornerOption;
                            if (Option != null)
                            {
                                optionEntryHandle = Option.OptionEntryHandle;
                            }
                            break;
                        }

                    // Any index without an option member, FullRange included, reads as a null
                    // handle.
                    default:
                        {
                            optionEntryHandle = null;
                            break;
                        }
                }
            }
            catch
            {
                optionEntryHandle = null;
            }
            
        }

        /// <summary>
        /// Unlike the getter, this has no try/catch. Each case stores a new OptionEntry built from
        /// the handle and typed to that member's enum, replacing the existing entry, and indexes
        /// not listed here are ignored.
        /// </summary>
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, OptionEntryHandle value)
        {
            switch (propertyData)
            {
                // SideSlopeOption, the cut/fill option, the direction, the corner option and the
                // stroke corner option use DTMSideSlope enums from the terrain model library.
                case PropertyIndex.SlopeOption:
                    (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeOption = new OptionEntry<DTMSideSlopeOption>(value);
                    break;

                case PropertyIndex.CutFillOption:
                    (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeCutFillOption = new OptionEntry<DTMSideSlopeCutFillOption>(value);
                    break;

                case PropertyIndex.Direction:
                    (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeDirection = new OptionEntry<DTMSideSlopeDirection>(value);
                    break;

                case PropertyIndex.CornerOption:
                    (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeCornerOption = new OptionEntry<DTMSideSlopeCornerOption>(value);
                    break;

                // Both up-or-down members use the same SideSlopeDefinition.SideSlopeUpDownOption
                // enum.
                case PropertyIndex.StartSlopeUpOrDown:
                    (instanceData as ECRuledSurfaceBySlopeDTMRule).StartUpDownOption = new OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>(value);
                    break;

                case PropertyIndex.EndSlopeUpOrDown:
                    (instanceData as ECRuledSurfaceBySlopeDTMRule).EndUpDownOption = new OptionEntry<SideSlopeDefinition.SideSlopeUpDownOption>(value);
                    break;

                case PropertyIndex.SlopeTransitionMethod:
                    (instanceData as ECRuledSurfaceBySlopeDTMRule).SlopeTransitionMethod = new OptionEntry<SideSlopeDefinition.SlopeTransitionMethod>(value);
                    break;

                case PropertyIndex.StrokeCornerOption:
                    (instanceData as ECRuledSurfaceBySlopeDTMRule).SideSlopeStrokeCornerOption = new OptionEntry<DTMSideSlopeStrokeCornerOption>(value);
                    break;
            }
        }

        /// <summary>
        /// FullRange is held as a BoolEntry, and its Value is what this returns. Any other index
        /// reads as false.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex,
            Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.FullRange)
            {
                return (instanceData as ECRuledSurfaceBySlopeDTMRule).FullRange.Value;
            }
            return false;
        }

        /// <summary>
        /// A write replaces FullRange with a new BoolEntry holding the value instead of changing
        /// the existing entry. Other indexes are ignored.
        /// </summary>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex,
            Bentley.ECObjects.Instance.IECPropertyValue propVal,
            bool value)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.FullRange)
            {
                (instanceData as ECRuledSurfaceBySlopeDTMRule).FullRange = new BoolEntry(value);
            }
        }
    }
}
