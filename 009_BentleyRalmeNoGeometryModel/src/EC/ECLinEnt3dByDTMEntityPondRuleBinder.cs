/*
 * Lazily builds the lightweight EC class for LinEnt3dByDTMEntityPondRule on top of
 * ECBaseLinEnt3dRuleBinder.Class and registers four properties: Volume, Depth and Elevation as
 * doubles, and a ShowPond option. Each property is registered with a PropertyIndex value that
 * reaches the static get and set delegates as propertyData. There a switch picks the matching
 * field on the rule instance. A unit-conversion delegate rescales the three doubles by the
 * coordinate scale factor.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using ECObjectsv3 = Bentley.ECObjects;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.TerrainModel.ImportExport;

using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using System.Windows.Forms;
using Bentley.RalmeNo.Objects.Data;


namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECLinEnt3dByDTMEntityPondRuleBinder
    {
        // --- The lightweight class
        private const string                CLASS_LinEnt3dByDTMEntityPondRule = "LinEnt3dByDTMEntityPondRule";
        /// <summary>
        /// Shared by every reader of Class; it stays null until the first read builds and fills it.
        /// </summary>
        private static ModelLightweightClass m_class;
        public  static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Everything in this branch runs once, right after creation, so the properties
                    // and the conversion delegate are attached before the first read returns the
                    // class.
                    m_class = ModelLightweightClass.Create<LinEnt3dByDTMEntityPondRule> (CLASS_LinEnt3dByDTMEntityPondRule, ECBaseLinEnt3dRuleBinder.Class, LinEnt3dByDTMEntityPondRule.Create);


                    // Double
                    {
                    // One double type instance serves all three double properties; only the index
                    // passed with each property tells the shared delegates which field to touch.
                    ECObjectsv3.Lightweight.LightweightDoubleType   lightweightType = new ECObjectsv3.Lightweight.LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
                    ECObjectsv3.Lightweight.LightweightProperty     lwProperty     = new ECObjectsv3.Lightweight.LightweightProperty (PROP_LinEnt3dByDTMEntityPondRule_Volume, lightweightType, (int)PropertyIndex.Volume);
                    m_class.Add (lwProperty);
                    lwProperty = new ECObjectsv3.Lightweight.LightweightProperty (PROP_LinEnt3dByDTMEntityPondRule_Depth, lightweightType, (int)PropertyIndex.Depth);
                    m_class.Add (lwProperty);
                    lwProperty = new ECObjectsv3.Lightweight.LightweightProperty (PROP_LinEnt3dByDTMEntityPondRule_Elevation, lightweightType, (int)PropertyIndex.Elevation);
                    m_class.Add (lwProperty);
                    }

                    // Option
                    {
                    // The option type converts between the rule's typed ShowPondValue entry and
                    // the untyped OptionEntryHandle that the option delegates take and return.
                    LightweightOptionType lightweightType = new LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    ECObjectsv3.Lightweight.LightweightProperty lwProperty     = new ECObjectsv3.Lightweight.LightweightProperty
                                                                                            (PROP_LinEnt3dByDTMEntityPondRule_ShowPond, lightweightType, (int)PropertyIndex.ShowPond);
                    m_class.Add (lwProperty);
                    }
                    

                    // ConvertUnits scales Volume by the cube of CoordinateScaleFactor and Depth
                    // and Elevation linearly: with a factor of 2, a Volume of 10 becomes 80, a
                    // Depth of 3 becomes 6 and an Elevation of 5 becomes 10.
                    m_class.SetConvertUnitsDelegate (ConvertUnits);

                    }

                return m_class;
                }
        }

        private const string PROP_LinEnt3dByDTMEntityPondRule_Volume = "Volume";
        private const string PROP_LinEnt3dByDTMEntityPondRule_Depth = "Depth";
        private const string PROP_LinEnt3dByDTMEntityPondRule_Elevation = "Elevation";
        private const string PROP_LinEnt3dByDTMEntityPondRule_ShowPond = "LinEnt3dByDTMEntityPondRule_ShowPond";
        /// <summary>
        /// Each value is cast to int when its property is registered and cast back from
        /// propertyData in the delegates; a value with no case in a delegate falls through to that
        /// delegate's default.
        /// </summary>
        private enum PropertyIndex
                {
                Volume                  = 0,
                Depth                   = 1,
                Elevation               = 2,
                ShowPond                = 4
                };

        // --- Double accessors
        private static ConversionResult ConvertUnits (Object instanceData, ConvertUnitsInfo conversionInfo)
            {
            (instanceData as LinEnt3dByDTMEntityPondRule).Volume = (instanceData as LinEnt3dByDTMEntityPondRule).Volume * (conversionInfo.CoordinateScaleFactor *
                                                                              conversionInfo.CoordinateScaleFactor * conversionInfo.CoordinateScaleFactor);
            (instanceData as LinEnt3dByDTMEntityPondRule).Depth = (instanceData as LinEnt3dByDTMEntityPondRule).Depth * (conversionInfo.CoordinateScaleFactor);
            (instanceData as LinEnt3dByDTMEntityPondRule).Elevation = (instanceData as LinEnt3dByDTMEntityPondRule).Elevation * (conversionInfo.CoordinateScaleFactor);
            // Reports Changed unconditionally, even for a factor of 1 where the three values stay
            // the same.
            return ConversionResult.Changed;
            }

        /// <summary>
        /// instanceData must be a LinEnt3dByDTMEntityPondRule; for any other object the as-cast
        /// yields null and the field read throws a NullReferenceException.
        /// </summary>
        private static Double GetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {

                case PropertyIndex.Volume: return (instanceData as LinEnt3dByDTMEntityPondRule).Volume;
                case PropertyIndex.Depth: return (instanceData as LinEnt3dByDTMEntityPondRule).Depth;
                case PropertyIndex.Elevation: return (instanceData as LinEnt3dByDTMEntityPondRule).Elevation;
            }

            // Any index without a double field reads as 0.0 rather than raising an error.
            return 0.0;
        }

        /// <summary>
        /// Writes the value straight into the chosen field with no range check; an unmatched index
        /// leaves the instance unchanged.
        /// </summary>
        private static void   SetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Double value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Volume: (instanceData as LinEnt3dByDTMEntityPondRule).Volume = value;  break;
                case PropertyIndex.Depth: (instanceData as LinEnt3dByDTMEntityPondRule).Depth = value;  break;
                case PropertyIndex.Elevation: (instanceData as LinEnt3dByDTMEntityPondRule).Elevation = value;  break;
            }
        }
        // --- Option accessors
        private static void GetOptionDelegate (out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue)
            {
            // The out parameter must be assigned on every path, so any index other than ShowPond
            // returns a null handle.
            optionEntryHandle = null;
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ShowPond:
                    {
                    OptionEntry<LinEnt3dByDTMEntityPondRule.ShowPond> optionEntry = (instanceData as LinEnt3dByDTMEntityPondRule).ShowPondValue;
                    // Only the handle of the rule's current ShowPondValue entry leaves this
                    // method.
                    optionEntryHandle = optionEntry.OptionEntryHandle;
                    break;
                    }
                }
            }

        private static void SetOptionDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.ShowPond:
                    {
                    // A new typed entry is built from the incoming handle and assigned whole to
                    // ShowPondValue, replacing the previous entry.
                    OptionEntry<LinEnt3dByDTMEntityPondRule.ShowPond> optionEntry = new OptionEntry<LinEnt3dByDTMEntityPondRule.ShowPond> (value);
                    (instanceData as LinEnt3dByDTMEntityPondRule).ShowPondValue = optionEntry;
                    break;
                    }
                }
            }

    }
}
