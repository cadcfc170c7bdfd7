/*
 * Registers MeshObjectSettings as a lightweight EC class that derives from the application object
 * settings class, and connects its EC properties and relationships to the members of the object.
 * The Class getter builds the class on first use and caches it. It creates one option type, one
 * boolean type and one double type, each with a get/set delegate pair. Each property is added with
 * a PropertyIndex tag, and the delegates receive that tag back as propertyData to pick the member
 * to read or write. The getter then registers the object holder delegates, which map a
 * relationship class name in the forward direction to one of two holder members.
 */
using System;
using Bentley.Geometry;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Common;
using Bentley.RalmeNo.Common.Binders;
using Bentley.RalmeNo.ContentManagementModel.ECProxy;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Utilities;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
    {
    /// <summary>
    ///     <para>
    ///         This class is responsible for binding the CIF ECMeshObjectSettings class to be
    ///         lightweight in the CIF.
    ///     </para>
    /// </summary>
    public class ECMeshObjectSettingsBinder
        {
        /// <summary>
        /// Tag stored with each LightweightProperty and handed back to the delegates as
        /// propertyData. A new value needs a case in its type's get and set delegates; otherwise
        /// reads return the default (0.0, false or a null handle) and writes are silently dropped.
        /// </summary>
        private enum PropertyIndex 
            {
            VolumeOption,
            CutFactor,
            FillFactor,
            SplitMaterial,
            IncludeFillInMassOrdinate,
            IncludeCutInMassOrdinate,
            CustomDisplay,
            }
        /// <summary>
        /// Cached class definition; it stays null until the first read of Class.
        /// </summary>
        private static ModelLightweightClass s_class;

        #region Class constant strings
        /// <summary>
        /// EC class name passed to ModelLightweightClass.Create.
        /// </summary>
        private const string CLASS_MeshObjectSettings                  = "MeshObjectSettings";
        #endregion

        #region Property constant strings
        /// <summary>
        /// EC property names under which the MeshObjectSettings members are exposed; each one is
        /// paired with a PropertyIndex value in the Class getter.
        /// </summary>
        private const string PROP_MeshObjectSettingsVolumeOption                   = "MeshObjectSettingsVolumeOption";
        private const string PROP_MeshObjectSettingsCutFactor                      = "MeshObjectSettingsCutFactor";
        private const string PROP_MeshObjectSettingsFillFactor                     = "MeshObjectSettingsFillFactor";
        private const string PROP_MeshObjectSettingsSplitMaterial                  = "MeshObjectSettingsSplitMaterial";
        private const string PROP_MeshObjectSettingsIncludeFillInMassOrdinate      = "MeshObjectSettingsIncludeFillInMassOrdinate";
        private const string PROP_MeshObjectSettingsIncludeCutInMassOrdinate       = "MeshObjectSettingsIncludeCutInMassOrdinate";
        private const string PROP_MeshObjectSettingsCustomDisplay                  = "MeshObjectSettingsCustomDisplay";
        #endregion

        /// <summary>
        ///     <para>
        ///         Contains the static class binder for MeshObjectSettings.
        ///     </para>
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The first access creates the class, adds its seven properties and registers the
                // holder delegates. Later accesses return the cached instance, so the properties
                // are added only once.
                if (null == s_class)
                    {
                    // Create the class.
                    s_class = ModelLightweightClass.Create<MeshObjectSettings>(CLASS_MeshObjectSettings, ECClassBinder<ECApplicationObjectSettingsBinder>.Class, MeshObjectSettings.Create);

                    // A single option type serves both VolumeOption and CustomDisplay; the
                    // PropertyIndex passed with each property tells the option delegates which
                    // member to use.
                    var optionType            = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    s_class.Add(new LightweightProperty(PROP_MeshObjectSettingsVolumeOption, optionType, PropertyIndex.VolumeOption));
                    s_class.Add(new LightweightProperty(PROP_MeshObjectSettingsCustomDisplay, optionType, PropertyIndex.CustomDisplay));

                    // The three boolean properties share one type and are told apart by their
                    // PropertyIndex.
                    var boolType              = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    s_class.Add(new LightweightProperty(PROP_MeshObjectSettingsSplitMaterial, boolType, PropertyIndex.SplitMaterial));
                    s_class.Add(new LightweightProperty(PROP_MeshObjectSettingsIncludeFillInMassOrdinate, boolType, PropertyIndex.IncludeFillInMassOrdinate));
                    s_class.Add(new LightweightProperty(PROP_MeshObjectSettingsIncludeCutInMassOrdinate, boolType, PropertyIndex.IncludeCutInMassOrdinate));

                    // CutFactor and FillFactor share one double type.
                    var doubleType            = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    s_class.Add(new LightweightProperty(PROP_MeshObjectSettingsCutFactor, doubleType, PropertyIndex.CutFactor));
                    s_class.Add(new LightweightProperty(PROP_MeshObjectSettingsFillFactor, doubleType, PropertyIndex.FillFactor));

                    // Registering these delegates lets the relationship layer store and fetch the
                    // holders that MeshObjectSettings keeps for its geometry aspect relationships.
                    s_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }

                return s_class;
                }
            }
        #region Lightweight Method Delegates

        /// <summary>
        /// Reads a double member chosen by the PropertyIndex. For example,
        /// MeshObjectSettingsFillFactor is registered with PropertyIndex.FillFactor, so a read of
        /// that property returns the object's FillFactor. arrayIndex and propVal are not used.
        /// </summary>
        private static double GetDoubleDelegate 
            (
            object                  instanceData,
            object                  propertyData,
            int                     arrayIndex,
            IECPropertyValue        propVal
            )
            {
            // Unboxes the tag that was stored with the property when it was added in Class.
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.CutFactor:
                    return (instanceData as MeshObjectSettings).CutFactor;
                case PropertyIndex.FillFactor:
                    return (instanceData as MeshObjectSettings).FillFactor;
                default:
                    // Indexes that are not double properties read as 0.0.
                    return 0.0;
                }
            }

        /// <summary>
        /// Copies the incoming value straight to CutFactor or FillFactor with no range check here;
        /// any other index is ignored.
        /// </summary>
        private static void SetDoubleDelegate
            (
            object                  instanceData,
            object                  propertyData,
            int                     arrayIndex,
            IECPropertyValue        propVal,
            double                  value
            )
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.CutFactor:
                    (instanceData as MeshObjectSettings).CutFactor = value;
                    break;
                case PropertyIndex.FillFactor:
                    (instanceData as MeshObjectSettings).FillFactor = value;
                    break;
                }
            }

        /// <summary>
        /// Returns SplitMaterial or one of the two mass ordinate flags, chosen by the PropertyIndex
        /// in the same way as the double getter.
        /// </summary>
        private static bool GetBooleanDelegate 
            (
            object                  instanceData,
            object                  propertyData,
            int                     arrayIndex,
            IECPropertyValue        propVal
            )
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.SplitMaterial:
                    return (instanceData as MeshObjectSettings).SplitMaterial;
                case PropertyIndex.IncludeFillInMassOrdinate:
                    return (instanceData as MeshObjectSettings).IncludeFillInMassOrdinate;
                case PropertyIndex.IncludeCutInMassOrdinate:
                    return (instanceData as MeshObjectSettings).IncludeCutInMassOrdinate;
                default:
                    // Indexes that are not boolean properties read as false.
                    return false;
                }
           }

        /// <summary>
        /// Writes the value to the boolean member that matches the tag; other tags change nothing.
        /// </summary>
        private static void SetBooleanDelegate 
            (
            object                  instanceData,
            object                  propertyData,
            int                     arrayIndex,
            IECPropertyValue        propVal,
            bool                    value
            )
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.SplitMaterial:
                    (instanceData as MeshObjectSettings).SplitMaterial = value;
                    break;
                case PropertyIndex.IncludeFillInMassOrdinate:
                    (instanceData as MeshObjectSettings).IncludeFillInMassOrdinate = value;
                    break;
                case PropertyIndex.IncludeCutInMassOrdinate:
                    (instanceData as MeshObjectSettings).IncludeCutInMassOrdinate = value;
                    break;
                }
            }

        /// <summary>
        ///     <para>
        ///         Assigns to the optionEntryHandle the value of the MeshObjectSettingsVolumeOption or MeshObjectSettingsCustomDisplay property for the passed MeshObjectSettings.
        ///     </para>
        /// </summary>
        public static void GetOptionDelegate
            (
            out OptionEntryHandle   optionEntryHandle,
            object                  instanceData,
            object                  propertyData,
            int                     arrayIndex,
            IECPropertyValue        propValue
            )
            {
            // An out parameter must be assigned on every path, so the handle starts as null and
            // stays null if no case below applies.
            optionEntryHandle = null;
            // A safe cast; an instance of any other type leaves the handle null.
            MeshObjectSettings mos = instanceData as MeshObjectSettings;
            if (null != mos)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.VolumeOption:
                        // Returns the handle of the OptionEntry currently held by the object, not
                        // a copy of the option's value.
                        optionEntryHandle = mos.VolumeOption.OptionEntryHandle;
                        break;
                    case PropertyIndex.CustomDisplay:
                        optionEntryHandle = mos.CustomDisplay.OptionEntryHandle;
                        break;
                    }
                }
            }

        /// <summary>
        ///     <para>
        ///         Sets the value of the MeshObjectSettingsVolumeOption or MeshObjectSettingsCustomDisplay property for the passed MeshObjectSettings to the passed optionEntryHandle.
        ///     </para>
        /// </summary>
        public static void SetOptionDelegate
            (
            object                  instanceData,
            object                  propertyData,
            int                     arrayIndex,
            IECPropertyValue         propValue,
            OptionEntryHandle        value
            )
            {
            // Unlike the double and boolean setters, this checks the instance type first, so an
            // instance of another type is left untouched.
            MeshObjectSettings mos = instanceData as MeshObjectSettings;
            if (null != mos)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.VolumeOption:
                        // The handle is wrapped in a new OptionEntry<MeshVolumeOption>, which
                        // replaces the stored entry rather than modifying the old one.
                        mos.VolumeOption = new OptionEntry<MeshVolumeOption>(value);
                        break;
                    case PropertyIndex.CustomDisplay:
                        // The same replacement for the display option, typed as
                        // CustomDisplayOption.
                        mos.CustomDisplay = new OptionEntry<CustomDisplayOption>(value);
                        break;
                    }
                }
            }
        #endregion

        #region Object Holder Delegates
        /// <summary>
        /// Stores an incoming holder in the member chosen by the relationship class name. Only the
        /// forward direction is stored; backward relationships and unknown names are ignored.
        /// GetObjectHolder must use the same name-to-member mapping so that a holder written here
        /// can be read back.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            string relationshipName = relation.RelationshipClass.Name;

            if (relationshipName == Constants.REL_MeshObjectSettings__ReplacedGeometryAspect)
                {
                // Only the forward end of the relationship owns the holder on this object.
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    ((MeshObjectSettings)instance).ReplacedGeometryAspectHolder = holder;
                    }
                }
            else if (relationshipName == Constants.REL_MeshObjectSettings__NotReplacedGeometryAspect)
                {
                // This relationship is stored in RemovedAndReplacedGeometryAspectHolder, and
                // GetObjectHolder reads from the same member.
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    ((MeshObjectSettings)instance).RemovedAndReplacedGeometryAspectHolder = holder;
                    }
                }
            }

        /// <summary>
        /// Mirror of SetObjectHolder. It returns the holder for a known relationship in the forward
        /// direction, and null in every other case.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            // Stays null when neither name matches or the direction is not Forward.
            IObjectHolder holder = null;

            string relationshipName = relation.RelationshipClass.Name;

            if (relationshipName == Constants.REL_MeshObjectSettings__ReplacedGeometryAspect)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((MeshObjectSettings)instance).ReplacedGeometryAspectHolder;
                    }
                }
            else if (relationshipName == Constants.REL_MeshObjectSettings__NotReplacedGeometryAspect)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((MeshObjectSettings)instance).RemovedAndReplacedGeometryAspectHolder;
                    }
                }

            return holder;
            }
        #endregion Object Holder Delegates
        } // Class ECMeshObjectSettingsBinder
    }
