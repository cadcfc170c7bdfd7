/*
 * Registers SuperElevationObjectSettings as a lightweight EC class that derives from the
 * application object settings class. The Class getter builds it once and adds two boolean
 * properties, DisplayFill and EnableGradient, which share one boolean type. Each property carries
 * a PropertyIndex tag that the boolean delegates unbox to choose the member. The getter also
 * registers object holder delegates, which map the left and right side element template
 * relationships to holder members in the forward direction only.
 */
using System;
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
    ///         This class is responsible for binding the CIF ECSuperElevationObjectSettings class to be
    ///         lightweight in the CIF.
    ///     </para>
    /// </summary>
    public class ECSuperElevationObjectSettingsBinder
        {
        /// <summary>
        /// Tags passed back as propertyData to tell the two boolean properties apart. A new value
        /// needs a case in both boolean delegates.
        /// </summary>
        private enum PropertyIndex { DisplayFill, EnableGradient }
        /// <summary>
        /// Cached class definition; it stays null until Class is first read.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass s_class;
        #region Class constant strings
        private const string CLASS_SuperElevationObjectSettings                         = "SuperElevationObjectSettings";
        #endregion

        #region Property constant strings
        /// <summary>
        /// EC property names; each one is paired with a PropertyIndex value in the Class getter.
        /// </summary>
        private const string PROP_SuperElevationObjectSettingsDisplayFill               = "SuperElevationObjectSettingsDisplayFill";
        private const string PROP_SuperElevationObjectSettingsEnableGradient            = "SuperElevationObjectSettingsEnableGradient";
        #endregion

        /// <summary>
        ///     <para>
        ///         Contains the static class binder for SuperElevationObjectSettings.
        ///     </para>
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
            {
            get
                {
                // The first access builds the class and adds the two properties; the cached
                // instance is returned on later calls, so the properties are never added twice.
                if (null == s_class)
                    {
                    // Create the class.
                    s_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<SuperElevationObjectSettings>(CLASS_SuperElevationObjectSettings, Bentley.RalmeNo.Objects.ECClassBinder<ECApplicationObjectSettingsBinder>.Class, SuperElevationObjectSettings.Create);

                    // Create the properties
                    LightweightBooleanType boolType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);

                    // Both properties use the same boolean type; only the PropertyIndex argument
                    // sends a read or write to DisplayFill or EnableGradient.
                    s_class.Add(new LightweightProperty(PROP_SuperElevationObjectSettingsDisplayFill, boolType, PropertyIndex.DisplayFill));
                    s_class.Add(new LightweightProperty(PROP_SuperElevationObjectSettingsEnableGradient, boolType, PropertyIndex.EnableGradient));

                    // Lets the relationship layer store and fetch the side element template
                    // holders.
                    s_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }

                return s_class;
                }
            }
        #region Lightweight Method Delegates
        /// <summary>
        /// Reads DisplayFill or EnableGradient as chosen by the tag. The instance type is checked
        /// first, so an instance of another type reads as false.
        /// </summary>
        private static bool GetBooleanDelegate 
            (
            object                  instanceData,
            object                  propertyData,
            int                     arrayIndex,
            IECPropertyValue        propVal
            )
            {
            // A safe cast; null means the instance is not SuperElevationObjectSettings.
            SuperElevationObjectSettings se = instanceData as SuperElevationObjectSettings;
            if (null != se)
                {
                switch ((PropertyIndex) propertyData)
                    {
                    case PropertyIndex.DisplayFill:
                        return se.DisplayFill;
                    case PropertyIndex.EnableGradient:
                        return se.EnableGradient;
                    }
                }
             // Reached for a foreign instance or an unknown tag; both read as false.
             return false;
            }

        /// <summary>
        /// Writes the value to the member chosen by the tag; a foreign instance or an unknown tag
        /// changes nothing.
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
            // The same type check as the getter, so writes to other object types are ignored
            // rather than applied.
            SuperElevationObjectSettings se = instanceData as SuperElevationObjectSettings;
            if (null != se)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.DisplayFill:
                        se.DisplayFill = value;
                        break;
                    case PropertyIndex.EnableGradient:
                        se.EnableGradient = value;
                        break;
                    }
                }
            }
        #endregion

        #region Object Holder Delegates
        /// <summary>
        /// Returns LeftSideElementTemplateHolder or RightSideElementTemplateHolder when the
        /// relationship name matches and the direction is Forward; otherwise it returns null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder holder = null;

            string relationshipName = relation.RelationshipClass.Name;

            // Exact string comparison against the relationship constant; only the forward end is
            // held on this object.
            if (relationshipName == Constants.REL_SuperElevationObjectSettings__LeftSideElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((SuperElevationObjectSettings)instance).LeftSideElementTemplateHolder;
                    }
                }
            else if (relationshipName == Constants.REL_SuperElevationObjectSettings__RightSideElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    holder = ((SuperElevationObjectSettings)instance).RightSideElementTemplateHolder;
                    }
                }
            // Null means no holder is kept here for this relationship and direction.
            return holder;
            }

        /// <summary>
        /// Stores the holder in the member that GetObjectHolder reads for the same relationship, so
        /// the two methods must keep the same mapping.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            string relationshipName = relation.RelationshipClass.Name;

            // Backward directions and unmatched names fall through with no effect.
            if (relationshipName == Constants.REL_SuperElevationObjectSettings__LeftSideElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    ((SuperElevationObjectSettings)instance).LeftSideElementTemplateHolder = holder;
                    }
                }
            else if (relationshipName == Constants.REL_SuperElevationObjectSettings__RightSideElementTemplate)
                {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    ((SuperElevationObjectSettings)instance).RightSideElementTemplateHolder = holder;
                    }
                }
            }
        #endregion Object Holder Delegates
        } // Class ECSuperElevationObjectSettingsBinder
    }
