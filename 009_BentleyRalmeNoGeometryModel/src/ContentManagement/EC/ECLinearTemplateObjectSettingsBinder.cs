/*
 * Describes LinearTemplateObjectSettings to the EC lightweight schema layer as a class derived
 * from the application object settings class, with eleven boolean and five double properties plus
 * seven relationship holders. The Class getter builds the description once, registering each
 * property with a shared boolean or double type whose static delegates read or write the matching
 * member of the instance. A PropertyIndex value is stored with each property and handed back to
 * the delegates as propertyData, which is how they choose the member. Related objects are reached
 * through two holder delegates that dispatch on the relationship class name and act only in the
 * forward direction.
 */
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// EC binder for class LinearTemplateObjectSettings.
    /// </summary>
    public class ECLinearTemplateObjectSettingsBinder
    {
        #region Class
        /// <summary>
        /// Cached class description: null until the first Class access, after which every access
        /// returns this same object.
        /// </summary>
        private static ModelLightweightClass s_class;

        private const string CLASS_LinearTemplateObjectSettings = "LinearTemplateObjectSettings";
        private const string PROP_LinearTemplateObjectSettings_EnableClipping = "LinearTemplateObjectSettings_EnableClipping";
        private const string PROP_LinearTemplateObjectSettings_ExternalControlPoints = "LinearTemplateObjectSettings_ExternalControlPoints";
        private const string PROP_LinearTemplateObjectSettings_TopMeshDisplay = "LinearTemplateObjectSettings_TopMeshDisplay";
        private const string PROP_LinearTemplateObjectSettings_BottomMeshDisplay = "LinearTemplateObjectSettings_BottomMeshDisplay";
        private const string PROP_LinearTemplateObjectSettings_ComponentsDisplay = "LinearTemplateObjectSettings_ComponentsDisplay";
        private const string PROP_LinearTemplateObjectSettings_LinearFeaturesDisplay = "LinearTemplateObjectSettings_LinearFeaturesDisplay";
        private const string PROP_LinearTemplateObjectSettings_IncludeNullPointLinearFeaturesDisplay = "LinearTemplateObjectSettings_IncludeNullPointLinearFeaturesDisplay";
        private const string PROP_LinearTemplateObjectSettings_MajorContoursDisplay = "LinearTemplateObjectSettings_MajorContoursDisplay";
        private const string PROP_LinearTemplateObjectSettings_MajorContourInterval = "LinearTemplateObjectSettings_MajorContourInterval";
        private const string PROP_LinearTemplateObjectSettings_MajorContourFeatureDefinition = "LinearTemplateObjectSettings_MajorContourFeatureDefinition";
        private const string PROP_LinearTemplateObjectSettings_MinorContoursDisplay = "LinearTemplateObjectSettings_MinorContoursDisplay";
        private const string PROP_LinearTemplateObjectSettings_MinorContourInterval = "LinearTemplateObjectSettings_MinorContourInterval";
        private const string PROP_LinearTemplateObjectSettings_MinorContourFeatureDefinition = "LinearTemplateObjectSettings_MinorContourFeatureDefinition";
        private const string PROP_LinearTemplateObjectSettings_TransverseDisplay = "LinearTemplateObjectSettings_TransverseDisplay";
        private const string PROP_LinearTemplateObjectSettings_EnablePerpendicularTemplateDrops = "LinearTemplateObjectSettings_EnablePerpendicularTemplateDrops";
        private const string PROP_LinearTemplateObjectSettings_CorridorHandleLengthFactor = "LinearTemplateObjectSettings_CorridorHandleLengthFactor";
        private const string PROP_LinearTemplateObjectSettings_CorridorHandleSpacing = "LinearTemplateObjectSettings_CorridorHandleSpacing";
        private const string PROP_LinearTemplateObjectSettings_TemplateDropHandleLengthFactor = "LinearTemplateObjectSettings_TemplateDropHandleLengthFactor";

        /// <summary>
        /// Gets the Lightweight SchemaHelpers.ModelLightweightClass
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (s_class == null)
                {
                    // Unlike the linear binder, the base class is fetched through ECClassBinder
                    // rather than from a binder's static property directly; the lambda is handed
                    // over as the way to create new instances.
                    s_class = ModelLightweightClass.Create<LinearTemplateObjectSettings>(CLASS_LinearTemplateObjectSettings, ECClassBinder<ECApplicationObjectSettingsBinder>.Class, () => LinearTemplateObjectSettings.Create());

                    // One type object per value kind serves all properties of that kind; the
                    // delegates tell the properties apart by propertyData, not by which type
                    // object they came from.
                    LightweightBooleanType linearTemplateObjectSettingsBool = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    LightweightDoubleType linearTemplateObjectSettingsDouble = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);

                    // The order of these Add calls does not follow the enum order, and needs not
                    // to: each property carries its own PropertyIndex, so the delegates never
                    // depend on position.
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_BottomMeshDisplay, linearTemplateObjectSettingsBool, PropertyIndex.BottomMeshDisplay));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_ComponentsDisplay, linearTemplateObjectSettingsBool, PropertyIndex.ComponentsDisplay));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_EnableClipping, linearTemplateObjectSettingsBool, PropertyIndex.EnableClipping));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_ExternalControlPoints, linearTemplateObjectSettingsBool, PropertyIndex.ExternalControlPoints));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_IncludeNullPointLinearFeaturesDisplay, linearTemplateObjectSettingsBool, PropertyIndex.IncludeNullPointLinearFeaturesDisplay));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_LinearFeaturesDisplay, linearTemplateObjectSettingsBool, PropertyIndex.LinearFeaturesDisplay));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_MajorContoursDisplay, linearTemplateObjectSettingsBool, PropertyIndex.MajorContoursDisplay));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_MinorContoursDisplay, linearTemplateObjectSettingsBool, PropertyIndex.MinorContoursDisplay));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_TopMeshDisplay, linearTemplateObjectSettingsBool, PropertyIndex.TopMeshDisplay));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_TransverseDisplay, linearTemplateObjectSettingsBool, PropertyIndex.TransverseDisplay));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_EnablePerpendicularTemplateDrops, linearTemplateObjectSettingsBool, PropertyIndex.EnablePerpendicularTemplateDrops));
                    // These five doubles go through GetDoubleDelegate and SetDoubleDelegate; a
                    // double property whose index is not tested there reads as 0.0 and ignores
                    // writes.
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_MajorContourInterval, linearTemplateObjectSettingsDouble, PropertyIndex.MajorContourInterval));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_MinorContourInterval, linearTemplateObjectSettingsDouble, PropertyIndex.MinorContourInterval));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_CorridorHandleLengthFactor, linearTemplateObjectSettingsDouble, PropertyIndex.CorridorHandleLengthFactor));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_CorridorHandleSpacing, linearTemplateObjectSettingsDouble, PropertyIndex.CorridorHandleSpacing));
                    s_class.Add(new LightweightProperty(PROP_LinearTemplateObjectSettings_TemplateDropHandleLengthFactor, linearTemplateObjectSettingsDouble, PropertyIndex.TemplateDropHandleLengthFactor));

                    // Relationships to other settings objects and element templates are stored as
                    // IObjectHolder values on the instance, reached through these two delegates
                    // instead of through properties.
                    s_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return s_class;
            }
        }

        /// <summary>
        /// The delegates below compare propertyData against these values, so a property added to
        /// Class must pass a value here and have a branch in the getter and setter for its kind.
        /// </summary>
        private enum PropertyIndex
        {
            EnableClipping,
            ExternalControlPoints,
            TopMeshDisplay,
            TopMeshFeatureDefinition,
            BottomMeshDisplay,
            BottomMeshFeatureDefinition,
            ComponentsDisplay,
            LinearFeaturesDisplay,
            IncludeNullPointLinearFeaturesDisplay,
            MajorContoursDisplay,
            MajorContourInterval,
            MajorContourFeatureDefinition,
            MinorContoursDisplay,
            MinorContourInterval,
            MinorContourFeatureDefinition,
            TransverseDisplay,
            EnablePerpendicularTemplateDrops,
            CorridorElementTemplate,
            CorridorHandleLengthFactor,
            CorridorHandleSpacing,
            TemplateDropElementTemplate,
            TemplateDropHandleLengthFactor,
            PointControlElementTemplate,
        }

        /// <summary>
        /// Walks a chain of tests on the index and returns the first matching boolean member; for
        /// example a property registered with PropertyIndex.TopMeshDisplay returns the
        /// TopMeshDisplay member.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            LinearTemplateObjectSettings linearTemplateObjectSettings = instanceData as LinearTemplateObjectSettings;
            if (linearTemplateObjectSettings != null)
            {
                // Unboxing: propertyData must hold a boxed PropertyIndex or its underlying int,
                // otherwise the cast throws InvalidCastException.
                PropertyIndex propertyIndex = (PropertyIndex)propertyData;
                if (propertyIndex == PropertyIndex.BottomMeshDisplay)
                    return linearTemplateObjectSettings.BottomMeshDisplay;
                if (propertyIndex == PropertyIndex.ComponentsDisplay)
                    return linearTemplateObjectSettings.ComponentsDisplay;
                if (propertyIndex == PropertyIndex.EnableClipping)
                    return linearTemplateObjectSettings.EnableClipping;
                if (propertyIndex == PropertyIndex.ExternalControlPoints)
                    return linearTemplateObjectSettings.ExternalControlPoints;
                if (propertyIndex == PropertyIndex.IncludeNullPointLinearFeaturesDisplay)
                    return linearTemplateObjectSettings.IncludeNullPointLinearFeaturesDisplay;
                if (propertyIndex == PropertyIndex.LinearFeaturesDisplay)
                    return linearTemplateObjectSettings.LinearFeaturesDisplay;
                // The EC index uses the plural MajorContoursDisplay while the object member is
                // MajorContourDisplay; the minor contour pair below follows the same pattern.
                if (propertyIndex == PropertyIndex.MajorContoursDisplay)
                    return linearTemplateObjectSettings.MajorContourDisplay;
                if (propertyIndex == PropertyIndex.MinorContoursDisplay)
                    return linearTemplateObjectSettings.MinorContourDisplay;
                if (propertyIndex == PropertyIndex.TopMeshDisplay)
                    return linearTemplateObjectSettings.TopMeshDisplay;
                if (propertyIndex == PropertyIndex.TransverseDisplay)
                    return linearTemplateObjectSettings.TransverseDisplay;
                if (propertyIndex == PropertyIndex.EnablePerpendicularTemplateDrops)
                    return linearTemplateObjectSettings.EnablePerpendicularTemplateDrops;
            }
            // Reached when instanceData is not a LinearTemplateObjectSettings or the index matches
            // none of the tests above.
            return false;
        }

        /// <summary>
        /// The tests are separate ifs rather than else-ifs, but since propertyData holds one value,
        /// at most one assignment runs per call; a wrong instance type or an unmatched index
        /// changes nothing.
        /// </summary>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            LinearTemplateObjectSettings linearTemplateObjectSettings = instanceData as LinearTemplateObjectSettings;
            if (linearTemplateObjectSettings != null)
            {
                PropertyIndex propertyIndex = (PropertyIndex)propertyData;
                if (propertyIndex == PropertyIndex.BottomMeshDisplay)
                    linearTemplateObjectSettings.BottomMeshDisplay = value;
                if (propertyIndex == PropertyIndex.ComponentsDisplay)
                    linearTemplateObjectSettings.ComponentsDisplay = value;
                if (propertyIndex == PropertyIndex.EnableClipping)
                    linearTemplateObjectSettings.EnableClipping = value;
                if (propertyIndex == PropertyIndex.ExternalControlPoints)
                    linearTemplateObjectSettings.ExternalControlPoints = value;
                if (propertyIndex == PropertyIndex.IncludeNullPointLinearFeaturesDisplay)
                    linearTemplateObjectSettings.IncludeNullPointLinearFeaturesDisplay = value;
                if (propertyIndex == PropertyIndex.LinearFeaturesDisplay)
                    linearTemplateObjectSettings.LinearFeaturesDisplay = value;
                // Writes the singular MajorContourDisplay member for the plural EC index,
                // mirroring the getter.
                if (propertyIndex == PropertyIndex.MajorContoursDisplay)
                    linearTemplateObjectSettings.MajorContourDisplay = value;
                if (propertyIndex == PropertyIndex.MinorContoursDisplay)
                    linearTemplateObjectSettings.MinorContourDisplay = value;
                if (propertyIndex == PropertyIndex.TopMeshDisplay)
                    linearTemplateObjectSettings.TopMeshDisplay = value;
                if (propertyIndex == PropertyIndex.TransverseDisplay)
                    linearTemplateObjectSettings.TransverseDisplay = value;
                if (propertyIndex == PropertyIndex.EnablePerpendicularTemplateDrops)
                    linearTemplateObjectSettings.EnablePerpendicularTemplateDrops = value;
            }

        }

        /// <summary>
        /// Same dispatch as the boolean getter, over the five double members; a property registered
        /// with MinorContourInterval, for instance, returns MinorContourInterval from the instance.
        /// </summary>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            LinearTemplateObjectSettings linearTemplateObjectSettings = instanceData as LinearTemplateObjectSettings;
            if (linearTemplateObjectSettings != null)
            {
                PropertyIndex propertyIndex = (PropertyIndex)propertyData;
                if (propertyIndex == PropertyIndex.MajorContourInterval)
                    return linearTemplateObjectSettings.MajorContourInterval;
                if (propertyIndex == PropertyIndex.MinorContourInterval)
                    return linearTemplateObjectSettings.MinorContourInterval;
                if (propertyIndex == PropertyIndex.CorridorHandleLengthFactor)
                    return linearTemplateObjectSettings.CorridorHandleLengthFactor;
                if (propertyIndex == PropertyIndex.CorridorHandleSpacing)
                    return linearTemplateObjectSettings.CorridorHandleSpacing;
                if (propertyIndex == PropertyIndex.TemplateDropHandleLengthFactor)
                    return linearTemplateObjectSettings.TemplateDropHandleLengthFactor;
            }
            // Default for a non-matching instance or an unmatched index, indistinguishable from a
            // stored value of 0.0.
            return 0.0;
        }

        /// <summary>
        /// Stores the value as given; no range checks are made here, so a zero or negative interval
        /// or spacing reaches the object unchanged.
        /// </summary>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            LinearTemplateObjectSettings linearTemplateObjectSettings = instanceData as LinearTemplateObjectSettings;
            if (linearTemplateObjectSettings != null)
            {
                PropertyIndex propertyIndex = (PropertyIndex)propertyData;
                if (propertyIndex == PropertyIndex.MajorContourInterval)
                    linearTemplateObjectSettings.MajorContourInterval = value;
                if (propertyIndex == PropertyIndex.MinorContourInterval)
                    linearTemplateObjectSettings.MinorContourInterval = value;
                if (propertyIndex == PropertyIndex.CorridorHandleLengthFactor)
                    linearTemplateObjectSettings.CorridorHandleLengthFactor = value;
                if (propertyIndex == PropertyIndex.CorridorHandleSpacing)
                    linearTemplateObjectSettings.CorridorHandleSpacing = value;
                if (propertyIndex == PropertyIndex.TemplateDropHandleLengthFactor)
                    linearTemplateObjectSettings.TemplateDropHandleLengthFactor = value;
            }
        }

        /// <summary>
        /// Stores the holder on the member named by the relationship class, but only when
        /// RelatedDirection is Forward; other directions and unknown relationship names are
        /// ignored. The direct casts require instance to be a LinearTemplateObjectSettings and
        /// throw otherwise, unlike the as-casts in the property delegates.
        /// </summary>
        private static void SetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                // Example: a forward LinearTemplateObjectSettings__TopMeshObjectSettings
                // relationship sets TopMeshObjectSettingsHolder; the same name in the backward
                // direction falls through to break and stores nothing.
                case "LinearTemplateObjectSettings__TopMeshObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        ((LinearTemplateObjectSettings)instance).TopMeshObjectSettingsHolder = holder;
                    break;
                case "LinearTemplateObjectSettings__BottomMeshObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        ((LinearTemplateObjectSettings)instance).BottomMeshObjectSettingsHolder = holder;
                    break;
                case "LinearTemplateObjectSettings__MinorContoursObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        ((LinearTemplateObjectSettings)instance).MinorContourObjectSettingsHolder = holder;
                    break;
                case "LinearTemplateObjectSettings__MajorContoursObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        ((LinearTemplateObjectSettings)instance).MajorContourObjectSettingsHolder = holder;
                    break;
                // The last three relationships hold element templates rather than nested object
                // settings, but are stored the same way.
                case "LinearTemplateObjectSettings__CorridorElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        ((LinearTemplateObjectSettings)instance).CorridorElementTemplateHolder = holder;
                    break;
                case "LinearTemplateObjectSettings__TemplateDropElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        ((LinearTemplateObjectSettings)instance).TemplateDropElementTemplateHolder = holder;
                    break;
                case "LinearTemplateObjectSettings__PointControlElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        ((LinearTemplateObjectSettings)instance).PointControlElementTemplateHolder = holder;
                    break;
            }
        }

        /// <summary>
        /// Mirror of SetObjectHolder: returns the member chosen by relationship name for the
        /// forward direction, and null for any other direction or an unknown name.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
        {
            IObjectHolder holder = null;

            // The major and minor contour cases appear in the opposite order to SetObjectHolder;
            // matching is by name, so the order has no effect.
            switch (relation.RelationshipClass.Name)
            {
                case "LinearTemplateObjectSettings__TopMeshObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return ((LinearTemplateObjectSettings)instance).TopMeshObjectSettingsHolder;
                    break;
                case "LinearTemplateObjectSettings__BottomMeshObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return ((LinearTemplateObjectSettings)instance).BottomMeshObjectSettingsHolder;
                    break;
                case "LinearTemplateObjectSettings__MajorContoursObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return ((LinearTemplateObjectSettings)instance).MajorContourObjectSettingsHolder;
                    break;
                case "LinearTemplateObjectSettings__MinorContoursObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return ((LinearTemplateObjectSettings)instance).MinorContourObjectSettingsHolder;
                    break;
                case "LinearTemplateObjectSettings__CorridorElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return ((LinearTemplateObjectSettings)instance).CorridorElementTemplateHolder;
                    break;
                case "LinearTemplateObjectSettings__TemplateDropElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return ((LinearTemplateObjectSettings)instance).TemplateDropElementTemplateHolder;
                    break;
                case "LinearTemplateObjectSettings__PointControlElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return ((LinearTemplateObjectSettings)instance).PointControlElementTemplateHolder;
                    break;
            }

            // holder is never reassigned, so this returns null whenever no case returned a member.
            return holder;
        }

        #endregion
    }
}
