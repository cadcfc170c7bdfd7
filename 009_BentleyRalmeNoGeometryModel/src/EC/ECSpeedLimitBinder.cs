using System;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Geometry.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Class defining a ECSpeedLimit class for streaming ECPersistent object within Cif models.
    /// </summary>
    public class ECSpeedLimitBinder
        {
        #region Fields

        /// <summary>
        /// Built lazily on first access to Class and reused for every SpeedLimit.
        /// </summary>
        private static ModelLightweightClass m_class;

        #region Names

        private const string CLASS_SpeedLimit = "SpeedLimit";

        private const string PROP_Speed = "SpeedLimit_Speed";
        private const string PROP_Acceleration = "SpeedLimit_Acceleration";
        private const string PROP_Location = "SpeedLimit_Location";

        /// <summary>
        /// Numbering starts at 1, so property data of 0 matches no case and reads as default
        /// values. These values are what the delegates switch on.
        /// </summary>
        enum PropertyIndex
            {
            Speed = 1,
            Acceleration = 2,
            Location = 3
            }

        #endregion

        #endregion

        #region Construction

        private ECSpeedLimitBinder()
            {
            }

        #endregion

        #region Public

        /// <summary>
        /// Get the ECClass object for ECSpeedLimit and related ECProperty objects.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // The base class is ECEntityBinder.Class, and the factory creates SpeedLimit
                    // instances when the model is read.
                    m_class = ModelLightweightClass.Create<SpeedLimit>(CLASS_SpeedLimit, ECEntityBinder.Class, SpeedLimit.Create);

                    LightweightDoubleType doubleType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    LightweightProperty prop;

                    prop = new LightweightProperty(PROP_Speed, doubleType, PropertyIndex.Speed);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_Acceleration, doubleType, PropertyIndex.Acceleration);
                    m_class.Add(prop);

                    // Location is persisted as an option entry handle, not as a number, so it
                    // needs the option delegates rather than the double ones.
                    LightweightOptionType locationType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    prop = new LightweightProperty(PROP_Location, locationType, PropertyIndex.Location);
                    m_class.Add(prop);

                    // Set last; GetObjectHolder and SetObjectHolder supply the links to the parent
                    // speed table and to the start and end station points.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }

                return m_class;
                }
            }

        #region Delegate Support

        #region StandardType delegates
        #region Double

        /// <summary>
        /// Delegate ValueGetter support function for retrieving double values of SpeedLimit objects.
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <returns>Double value
        /// </returns>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Speed:
                    return (instanceData as SpeedLimit).Speed;

                case PropertyIndex.Acceleration:
                    return (instanceData as SpeedLimit).Acceleration;

                default:
                    break;
                }
            // Unknown indices read as 0.0, and writes to them are ignored.
            return 0;
            }

        /// <summary>
        /// Delegate ValueSetter support function for setting double values of SpeedLimit objects.
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <param name="value">value to set.
        /// </param>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Speed:
                    (instanceData as SpeedLimit).Speed = value;
                    break;

                case PropertyIndex.Acceleration:
                    (instanceData as SpeedLimit).Acceleration = value;
                    break;

                default:
                    break;
                }
            }
        #endregion
        #region Option

        /// <summary>
        /// Delegate OptionGetter support function for retrieving OptionEntryHandle value for Location property of SpeedLimit object.
        /// </summary>
        /// <param name="optionEntryHandle">Reference to OptionEntryHandle to modify.
        /// </param>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propValue">propValue requested.
        /// </param>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle,
                                             object instanceData,
                                             object propertyData,
                                             int arrayIndex,
                                             IECPropertyValue propValue)
            {
            // Always assigned first, so the out parameter is null for a non-SpeedLimit instance or
            // any index other than Location.
            optionEntryHandle = null;
            SpeedLimit onSectionPoison = (instanceData as SpeedLimit);
            if (onSectionPoison != null)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.Location:
                        {
                        OptionEntry<SpeedLimit.Location> opt = onSectionPoison.LocationOption;
                        optionEntryHandle = opt.OptionEntryHandle;
                        break;
                        }
                    default:
                        break;
                    }
                }
            }

        /// <summary>
        /// Delegate OptionSetter support function for setting OptionEntryHandle value for Location property of SpeedLimit object.
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propValue">propValue requested.
        /// </param>
        /// <param name="value">value to set.
        /// </param>
        public static void SetOptionDelegate(object instanceData,
                                             object propertyData,
                                             int arrayIndex,
                                             IECPropertyValue propValue,
                                             OptionEntryHandle value)
            {
            SpeedLimit onSectionPoison = (instanceData as SpeedLimit);
            if (onSectionPoison != null)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.Location:
                        {
                        // A new OptionEntry is wrapped around the handle each time; a
                        // non-SpeedLimit instance is ignored.
                        onSectionPoison.LocationOption = new OptionEntry<SpeedLimit.Location>(value);
                        break;
                        }
                    default:
                        break;
                    }
                }
            }

        #endregion
        #region ObjectHolder

        /// <summary>
        /// Delegate ECObjectHolderGetter support function.
        /// </summary>
        /// <param name="instance">instance of a class that defines relationships.
        /// </param>
        /// <param name="relation">Relationship that is needed.
        /// </param>
        /// <returns>An IObjectHolder object for the given instance and relationship.
        /// </returns>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            SpeedLimit et = instance as SpeedLimit;
            if (et != null)
                {
                switch (relation.RelationshipClass.Name)
                    {
                    // The speed table is the parent, so the holder is used only when this limit is
                    // reached in the Backward direction; in the Forward direction it falls through
                    // to null.
                    case "SpeedTable__SpeedLimit":
                        {
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                            {
                            return et.ParentHolder;
                            }
                        break;
                        }
                    // The station-point links are owned by the limit and are used only in the
                    // Forward direction.
                    case "SpeedLimit__StartStationPoint":
                        {
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            {
                            return et.StartStationPointHolder;
                            }
                        break;
                        }
                    case "SpeedLimit__EndStationPoint":
                        {
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            {
                            return et.EndStationPointHolder;
                            }
                        break;
                        }
                    default:
                        break;
                    }
                }
            // Unmatched relationships, wrong directions and non-SpeedLimit instances all return
            // null.
            return null;
            }

        /// <summary>
        /// Delegate ECObjectHolderSetter support function.
        /// </summary>
        /// <param name="instance">instance of a class that defines relationships.
        /// </param>
        /// <param name="relation">Relationship that is being set.
        /// </param>
        /// <param name="holder">ECObjectHolder needed to access the instance. Methods on the holder can be used to do that, or to persist the data in the holder to the ECDataBase.
        /// </param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            SpeedLimit et = instance as SpeedLimit;
            if (et != null)
                {
                switch (relation.RelationshipClass.Name)
                    {
                    // Must keep the same name and direction rules as GetObjectHolder; otherwise a
                    // holder set here could not be read back, or the wrong holder could be
                    // returned.
                    case "SpeedTable__SpeedLimit":
                        {
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                            {
                            et.ParentHolder = holder;
                            }
                        break;
                        }
                    case "SpeedLimit__StartStationPoint":
                        {
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            {
                            et.StartStationPointHolder = holder;
                            }
                        break;
                        }
                    case "SpeedLimit__EndStationPoint":
                        {
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                            {
                            et.EndStationPointHolder = holder;
                            }
                        break;
                        }
                    default:
                        break;
                    }
                }
            }
        #endregion
        #endregion
        #endregion
        #endregion
        }
    }
