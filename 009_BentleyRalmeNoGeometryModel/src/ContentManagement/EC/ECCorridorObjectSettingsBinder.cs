/*
 * Describes the CorridorObjectSettings object to the lightweight EC layer and binds its properties
 * and relationships to members of CorridorObjectSettings instances. The Class getter builds the
 * class once, on first access: it derives it from the class ECClassBinder yields for
 * ECApplicationObjectSettingsBinder, registers boolean and double properties, and installs the
 * holder delegates. Each property is tagged with a PropertyIndex value. One shared getter and
 * setter per value type casts that tag back and switches on it to reach the matching member.
 * Relationship access goes through SetObjectHolder and GetObjectHolder, which pick a holder member
 * by relationship class name and act only on the forward direction.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel.EC;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
    {
    /// <summary>
    /// Holds no instance state. Everything is static and reached through Class, so the binder is
    /// never instantiated to be used.
    /// </summary>
    public class ECCorridorObjectSettingsBinder
        {
        /// <summary>
        /// Cache for the built class. It stays null until the first read of Class, which fills it.
        /// Later reads return that same object instead of rebuilding the class and re-adding its
        /// properties.
        /// </summary>
        private static ModelLightweightClass s_class;

        /// <summary>
        /// EC class name handed to ModelLightweightClass.Create. Relationship names matched in
        /// SetObjectHolder and GetObjectHolder also begin with this name followed by a double
        /// underscore.
        /// </summary>
        private const string CLASS_CorridorObjectSettings = "CorridorObjectSettings";
        /// <summary>
        /// EC property names, each prefixed with the class name. Only the names passed to
        /// s_class.Add in the Class getter become properties of the class. A name here that is
        /// never added has no effect on the EC side.
        /// </summary>
        private const string PROP_CorridorObjectSettings_TemplateDropIntervalMultiplier = "CorridorObjectSettings_TemplateDropIntervalMultiplier";
        private const string PROP_CorridorObjectSettings_HorizontalCardinalPointsDisplay = "CorridorObjectSettings_HorizontalCardinalPointsDisplay";
        private const string PROP_CorridorObjectSettings_VerticalCardinalPointsDisplay = "CorridorObjectSettings_VerticalCardinalPointsDisplay";
        private const string PROP_CorridorObjectSettings_ExternalControlPointsDisplay = "CorridorObjectSettings_ExternalControlPointsDisplay";
        private const string PROP_CorridorObjectSettings_DensifyHorizontal = "CorridorObjectSettings_DensifyHorizontal";
        private const string PROP_CorridorObjectSettings_DensifyHorizontalValue = "CorridorObjectSettings_DensifyHorizontalValue";
        private const string PROP_CorridorObjectSettings_DensifyVertical = "CorridorObjectSettings_DensifyVertical";
        private const string PROP_CorridorObjectSettings_DensifyVerticalValue = "CorridorObjectSettings_DensifyVerticalValue";
        private const string PROP_CorridorObjectSettings_EnableClipping = "CorridorObjectSettings_EnableClipping";
        private const string PROP_CorridorObjectSettings_EnablePerpendicularTemplateDrops = "CorridorObjectSettings_EnablePerpendicularTemplateDrops";
        private const string PROP_CorridorObjectSettings_TopMeshDisplay = "CorridorObjectSettings_TopMeshDisplay";
        private const string PROP_CorridorObjectSettings_TopMeshFeatureDefinition = "CorridorObjectSettings_TopMeshFeatureDefinition";
        private const string PROP_CorridorObjectSettings_BottomMeshDisplay = "CorridorObjectSettings_BottomMeshDisplay";
        private const string PROP_CorridorObjectSettings_BottomMeshFeatureDefinition = "CorridorObjectSettings_BottomMeshFeatureDefinition";
        private const string PROP_CorridorObjectSettings_ComponentsDisplay = "CorridorObjectSettings_ComponentsDisplay";
        private const string PROP_CorridorObjectSettings_LinearFeaturesDisplay = "CorridorObjectSettings_LinearFeaturesDisplay";
        private const string PROP_CorridorObjectSettings_IncludeNullPointLinearFeaturesDisplay = "CorridorObjectSettings_IncludeNullPointLinearFeaturesDisplay";
        private const string PROP_CorridorObjectSettings_MajorContourDisplay = "CorridorObjectSettings_MajorContourDisplay";
        private const string PROP_CorridorObjectSettings_MajorContourInterval = "CorridorObjectSettings_MajorContourInterval";
        private const string PROP_CorridorObjectSettings_MajorContourFeatureDefinition = "CorridorObjectSettings_MajorContourFeatureDefinition";
        private const string PROP_CorridorObjectSettings_MinorContourDisplay = "CorridorObjectSettings_MinorContourDisplay";
        private const string PROP_CorridorObjectSettings_MinorContourInterval = "CorridorObjectSettings_MinorContourInterval";
        private const string PROP_CorridorObjectSettings_MinorContourFeatureDefinition = "CorridorObjectSettings_MinorContourFeatureDefinition";
        private const string PROP_CorridorObjectSettings_TransverseDisplay = "CorridorObjectSettings_TransverseDisplay";
        private const string PROP_CorridorObjectSettings_CorridorHandleLengthFactor = "CorridorObjectSettings_CorridorHandleLengthFactor";
        private const string PROP_CorridorObjectSettings_CorridorHandleSpacing = "CorridorObjectSettings_CorridorHandleSpacing";
        private const string PROP_CorridorObjectSettings_TemplateDropHandleLengthFactor = "CorridorObjectSettings_TemplateDropHandleLengthFactor";
        private const string PROP_CorridorObjectSettings_SingleStationDropHandleLengthFactor = "CorridorObjectSettings_SingleStationDropHandleLengthFactor";
        private const string PROP_CorridorObjectSettings_TransitionHandleLengthFactor = "CorridorObjectSettings_TransitionHandleLengthFactor";

        /// <summary>
        /// Tag attached to each registered property. The four value delegates cast their
        /// propertyData argument back to this enum to choose a member, so a property's tag must
        /// match a case in the delegate for its value type. Otherwise a read yields the default and
        /// a write is ignored. The explicit numbers follow the order of the name constants above.
        /// </summary>
        enum PropertyIndex : int
            {
            TemplateDropIntervalMultiplier = 0,
            HorizontalCardinalPointsDisplay = 1,
            VerticalCardinalPointsDisplay = 2,
            ExternalControlPointsDisplay = 3,
            DensifyHorizontal = 4,
            DensifyHorizontalValue = 5,
            DensifyVertical = 6,
            DensifyVerticalValue = 7,
            EnableClipping = 8,
            EnablePerpendicularTemplateDrops = 9,
            TopMeshDisplay = 10,
            TopMeshFeatureDefinition = 11,
            BottomMeshDisplay = 12,
            BottomMeshFeatureDefinition = 13,
            ComponentsDisplay = 14,
            LinearFeaturesDisplay = 15,
            IncludeNullPointLinearFeaturesDisplay = 16,
            MajorContourDisplay = 17,
            MajorContourInterval = 18,
            MajorContourFeatureDefinition = 19,
            MinorContourDisplay = 20,
            MinorContourInterval = 21,
            MinorContourFeatureDefinition = 22,
            TransverseDisplay = 23,
            CorridorHandleLengthFactor = 24,
            CorridorHandleSpacing = 25,
            TemplateDropHandleLengthFactor = 26,
            SingleStationDropHandleLengthFactor = 27,
            TransitionHandleLengthFactor = 28,
            };


        /// <summary>
        /// Entry point for the EC layer. The first read builds the whole class description and
        /// every later read returns the cached one, so property registration and delegate wiring
        /// happen exactly once per process.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // Lazy build. Everything inside runs only while s_class is null. Once the class
                // object is assigned, a second pass never re-adds properties to it.
                if (null == s_class)
                    {
                    // Creates the class under the name "CorridorObjectSettings" with the
                    // application object settings class as its base. CorridorObjectSettings.Create
                    // is passed as the factory for new instances. The holder delegates below cast
                    // those instances back to CorridorObjectSettings.
                    s_class = ModelLightweightClass.Create (CLASS_CorridorObjectSettings, ECClassBinder<ECApplicationObjectSettingsBinder>.Class, CorridorObjectSettings.Create);

                    // One boolean type object is built from the two boolean delegates and shared
                    // by every boolean property. The delegates tell properties apart only through
                    // the PropertyIndex tag each property carries.
                    var getBoolean = new LightweightBooleanType.ValueDelegate (GetBooleanDelegate);
                    var setBoolean = new LightweightBooleanType.SetDelegate (SetBooleanDelegate);
                    var boolType = new LightweightBooleanType (getBoolean, setBoolean);

                    // Same pattern for doubles. All double properties share this single type
                    // object, and GetDoubleDelegate and SetDoubleDelegate dispatch on the tag.
                    var getDouble = new LightweightDoubleType.ValueDelegate (GetDoubleDelegate);
                    var setDouble = new LightweightDoubleType.SetDelegate (SetDoubleDelegate);
                    var doubleType = new LightweightDoubleType (getDouble, setDouble);

                    // Each call pairs a property name, its value type and its PropertyIndex tag.
                    // If the tag does not match the name, the property reads and writes a
                    // different member than its name suggests. For example, the DensifyVertical
                    // name with the EnableClipping tag would route through the EnableClipping
                    // case.
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_DensifyHorizontal, boolType, PropertyIndex.DensifyHorizontal));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_DensifyVertical, boolType, PropertyIndex.DensifyVertical));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_EnableClipping, boolType, PropertyIndex.EnableClipping));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_ExternalControlPointsDisplay, boolType, PropertyIndex.ExternalControlPointsDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_HorizontalCardinalPointsDisplay, boolType, PropertyIndex.HorizontalCardinalPointsDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_VerticalCardinalPointsDisplay, boolType, PropertyIndex.VerticalCardinalPointsDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_EnablePerpendicularTemplateDrops, boolType, PropertyIndex.EnablePerpendicularTemplateDrops));
                    // The one double property in this first group. It uses doubleType, so its
                    // reads and writes go through GetDoubleDelegate and SetDoubleDelegate rather
                    // than the boolean pair.
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_TemplateDropIntervalMultiplier, doubleType, PropertyIndex.TemplateDropIntervalMultiplier));

                    // Display switches, all boolean. Each tag here has a matching case in both
                    // GetBooleanDelegate and SetBooleanDelegate.
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_BottomMeshDisplay, boolType, PropertyIndex.BottomMeshDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_ComponentsDisplay, boolType, PropertyIndex.ComponentsDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_IncludeNullPointLinearFeaturesDisplay, boolType, PropertyIndex.IncludeNullPointLinearFeaturesDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_LinearFeaturesDisplay, boolType, PropertyIndex.LinearFeaturesDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_MajorContourDisplay, boolType, PropertyIndex.MajorContourDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_MinorContourDisplay, boolType, PropertyIndex.MinorContourDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_TopMeshDisplay, boolType, PropertyIndex.TopMeshDisplay));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_TransverseDisplay, boolType, PropertyIndex.TransverseDisplay));

                    // Interval and handle values, all double. Each tag here has a case in both
                    // GetDoubleDelegate and SetDoubleDelegate, so these properties can be both
                    // read and written.
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_MajorContourInterval, doubleType, PropertyIndex.MajorContourInterval));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_MinorContourInterval, doubleType, PropertyIndex.MinorContourInterval));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_CorridorHandleLengthFactor, doubleType, PropertyIndex.CorridorHandleLengthFactor));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_CorridorHandleSpacing, doubleType, PropertyIndex.CorridorHandleSpacing));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_TemplateDropHandleLengthFactor, doubleType, PropertyIndex.TemplateDropHandleLengthFactor));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_SingleStationDropHandleLengthFactor, doubleType, PropertyIndex.SingleStationDropHandleLengthFactor));
                    s_class.Add (new LightweightProperty (PROP_CorridorObjectSettings_TransitionHandleLengthFactor, doubleType, PropertyIndex.TransitionHandleLengthFactor));

                    // Installs the relationship delegates on the class. Related objects are then
                    // stored on and fetched from the instance's holder members through
                    // SetObjectHolder and GetObjectHolder, not as plain property values.
                    s_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    }

                // Returns the cached class. On the first call it holds the properties registered
                // above; on later calls it is the same object.
                return s_class;
                }
            }

        /// <summary>
        /// Shared getter for every boolean property. instanceData is the object being read and
        /// propertyData is the PropertyIndex tag of the property. arrayIndex and propVal are not
        /// consulted, since all these properties are single values.
        /// </summary>
        private static bool GetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            // The as-cast yields null for any object that is not a CorridorObjectSettings. In that
            // case the code skips the switch and the method returns false.
            var instanceSettings = instanceData as CorridorObjectSettings;

            if (null != instanceSettings)
                {
                // Unboxes the tag that the property was registered with. Tags with no case below,
                // such as the double-valued ones, fall out of the switch to the false result.
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.DensifyHorizontal:
                        return instanceSettings.DensifyHorizontal;
                    case PropertyIndex.DensifyVertical:
                        return instanceSettings.DensifyVertical;
                    case PropertyIndex.EnableClipping:
                        return instanceSettings.EnableClipping;
                    case PropertyIndex.EnablePerpendicularTemplateDrops:
                        return instanceSettings.EnablePerpendicularTemplateDrops;
                    // The EC name carries a Display suffix, but the member read is
                    // ExternalControlPoints. The setter below writes the same member, so reads and
                    // writes stay symmetric.
                    case PropertyIndex.ExternalControlPointsDisplay:
                        return instanceSettings.ExternalControlPoints;
                    case PropertyIndex.HorizontalCardinalPointsDisplay:
                        return instanceSettings.HorizontalCardinalPointsDisplay;
                    case PropertyIndex.VerticalCardinalPointsDisplay:
                        return instanceSettings.VerticalCardinalPointsDisplay;
                    case PropertyIndex.BottomMeshDisplay:
                        return instanceSettings.BottomMeshDisplay;
                    case PropertyIndex.ComponentsDisplay:
                        return instanceSettings.ComponentsDisplay;
                    case PropertyIndex.IncludeNullPointLinearFeaturesDisplay:
                        return instanceSettings.IncludeNullPointLinearFeaturesDisplay;
                    case PropertyIndex.LinearFeaturesDisplay:
                        return instanceSettings.LinearFeaturesDisplay;
                    case PropertyIndex.MajorContourDisplay:
                        return instanceSettings.MajorContourDisplay;
                    case PropertyIndex.MinorContourDisplay:
                        return instanceSettings.MinorContourDisplay;
                    case PropertyIndex.TopMeshDisplay:
                        return instanceSettings.TopMeshDisplay;
                    case PropertyIndex.TransverseDisplay:
                        return instanceSettings.TransverseDisplay ;
                    }
                }

            // Default for a non-CorridorObjectSettings instance or a tag with no boolean case. The
            // caller gets false rather than an exception, so it cannot tell a missing mapping
            // apart from a stored false.
            return false;
            }

        /// <summary>
        /// Shared setter for every boolean property. It writes value into the member chosen by the
        /// tag and has the same cases as GetBooleanDelegate, so a value written here reads back
        /// unchanged.
        /// </summary>
        private static void SetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, Boolean value)
            {
            var instanceSettings = instanceData as CorridorObjectSettings;

            // When instanceData is not a CorridorObjectSettings, or the tag has no case, the write
            // is dropped without any error or notice.
            if (null != instanceSettings)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.DensifyHorizontal:
                        instanceSettings.DensifyHorizontal = value;
                        break;
                    case PropertyIndex.DensifyVertical:
                        instanceSettings.DensifyVertical = value;
                        break;
                    case PropertyIndex.EnableClipping:
                        instanceSettings.EnableClipping = value;
                        break;
                    case PropertyIndex.EnablePerpendicularTemplateDrops:
                        instanceSettings.EnablePerpendicularTemplateDrops = value;
                        break;
                    case PropertyIndex.ExternalControlPointsDisplay:
                        instanceSettings.ExternalControlPoints = value;
                        break;
                    case PropertyIndex.HorizontalCardinalPointsDisplay:
                        instanceSettings.HorizontalCardinalPointsDisplay = value;
                        break;
                    case PropertyIndex.VerticalCardinalPointsDisplay:
                        instanceSettings.VerticalCardinalPointsDisplay = value;
                        break;
                    case PropertyIndex.BottomMeshDisplay:
                        instanceSettings.BottomMeshDisplay = value;
                        break;
                    case PropertyIndex.ComponentsDisplay:
                        instanceSettings.ComponentsDisplay = value;
                        break;
                    case PropertyIndex.IncludeNullPointLinearFeaturesDisplay:
                        instanceSettings.IncludeNullPointLinearFeaturesDisplay = value;
                        break;
                    case PropertyIndex.LinearFeaturesDisplay:
                        instanceSettings.LinearFeaturesDisplay = value;
                        break;
                    case PropertyIndex.MajorContourDisplay:
                        instanceSettings.MajorContourDisplay = value;
                        break;
                    case PropertyIndex.MinorContourDisplay:
                        instanceSettings.MinorContourDisplay = value;
                        break;
                    case PropertyIndex.TopMeshDisplay:
                        instanceSettings.TopMeshDisplay = value;
                        break;
                    case PropertyIndex.TransverseDisplay:
                        instanceSettings.TransverseDisplay = value;
                        break;
                    }
                }
            }

        /// <summary>
        /// Shared getter for double properties. It works like GetBooleanDelegate: cast the
        /// instance, unbox the tag, return the member for that case.
        /// </summary>
        private static Double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            var instanceSettings = instanceData as CorridorObjectSettings;

            if (null != instanceSettings)
                {
                // Besides the eight tags registered as double properties, this switch also has
                // cases for DensifyHorizontalValue and DensifyVerticalValue. SetDoubleDelegate has
                // no cases for those two.
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.TemplateDropIntervalMultiplier:
                        return instanceSettings.TemplateDropIntervalMultiplier;
                    case PropertyIndex.DensifyHorizontalValue:
                        return instanceSettings.DensifyHorizontalValue;
                    case PropertyIndex.DensifyVerticalValue:
                        return instanceSettings.DensifyVerticalValue;
                    case PropertyIndex.MajorContourInterval:
                        return instanceSettings.MajorContourInterval;
                    case PropertyIndex.MinorContourInterval:
                        return instanceSettings.MinorContourInterval;
                    case PropertyIndex.CorridorHandleLengthFactor:
                        return instanceSettings.CorridorHandleLengthFactor;
                    case PropertyIndex.CorridorHandleSpacing:
                        return instanceSettings.CorridorHandleSpacing;
                    case PropertyIndex.TemplateDropHandleLengthFactor:
                        return instanceSettings.TemplateDropHandleLengthFactor;
                    case PropertyIndex.SingleStationDropHandleLengthFactor:
                        return instanceSettings.SingleStationDropHandleLengthFactor;
                    case PropertyIndex.TransitionHandleLengthFactor:
                        return instanceSettings.TransitionHandleLengthFactor;
                    }
                }

            // Fallback for a non-CorridorObjectSettings instance or a tag with no double case. A
            // caller sees 0.0, the same as a stored zero interval or factor.
            return 0.0;
            }

        /// <summary>
        /// Shared setter for double properties. It has one case for each of the eight double
        /// properties registered in Class. Any other tag leaves the instance unchanged.
        /// </summary>
        private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
            {
            var instanceSettings = instanceData as CorridorObjectSettings;

            // Same guard as the other delegates. A null or foreign instance makes the call a no-op
            // instead of throwing.
            if (null != instanceSettings)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.TemplateDropIntervalMultiplier:
                        instanceSettings.TemplateDropIntervalMultiplier = value;
                        break;
                    case PropertyIndex.MajorContourInterval:
                        instanceSettings.MajorContourInterval = value;
                        break;
                    case PropertyIndex.MinorContourInterval:
                        instanceSettings.MinorContourInterval = value;
                        break;
                    case PropertyIndex.CorridorHandleLengthFactor:
                        instanceSettings.CorridorHandleLengthFactor = value;
                        break;
                    case PropertyIndex.CorridorHandleSpacing:
                        instanceSettings.CorridorHandleSpacing = value;
                        break;
                    case PropertyIndex.TemplateDropHandleLengthFactor:
                        instanceSettings.TemplateDropHandleLengthFactor = value;
                        break;
                    case PropertyIndex.SingleStationDropHandleLengthFactor:
                        instanceSettings.SingleStationDropHandleLengthFactor = value;
                        break;
                    case PropertyIndex.TransitionHandleLengthFactor:
                        instanceSettings.TransitionHandleLengthFactor = value;
                        break;
                    }
                }
            }

        /// <summary>
        /// Stores the holder for a related object on the instance. The relationship class name
        /// picks which of the twelve holder members receives it, and only the forward direction
        /// from the settings object to the related object is stored. An unknown name or a backward
        /// direction leaves the instance untouched.
        /// </summary>
        private static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            // A C# switch on a string compares with exact, case-sensitive equality. A relationship
            // class name has to match one of these literals character for character, including the
            // double underscore.
            switch (relation.RelationshipClass.Name)
                {
                case "CorridorObjectSettings__TopMeshObjectSettings":
                    // Unlike the value delegates, this method does not null-check the as-cast.
                    // Once the name and direction match, instance must be a CorridorObjectSettings
                    // for the member assignment to succeed.
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).TopMeshObjectSettingsHolder = holder;
                    break;
                case "CorridorObjectSettings__BottomMeshObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).BottomMeshObjectSettingsHolder = holder;
                    break;
                    // The relationship name is plural (MajorContours) while the member is
                    // MajorContourObjectSettingsHolder. The same pairing holds for the minor
                    // contours case and in GetObjectHolder.
                    case "CorridorObjectSettings__MajorContoursObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).MajorContourObjectSettingsHolder = holder;
                    break;
                case "CorridorObjectSettings__MinorContoursObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).MinorContourObjectSettingsHolder = holder;
                    break;
                case "CorridorObjectSettings__CorridorElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).CorridorElementTemplateHolder = holder;
                    break;
                case "CorridorObjectSettings__SingleStationDropElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).SingleStationDropElementTemplateHolder = holder;
                    break;
                case "CorridorObjectSettings__TemplateDropElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).TemplateDropElementTemplateHolder = holder;
                    break;
                case "CorridorObjectSettings__TransitionElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).TransitionElementTemplateHolder = holder;
                    break;
                case "CorridorObjectSettings__PointControlElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).PointControlElementTemplateHolder = holder;
                    break;
                case "CorridorObjectSettings__KeyStationElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).KeyStationElementTemplateHolder = holder;
                    break;
                case "CorridorObjectSettings__EndConditionExceptionElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).EndConditionExceptionElementTemplateHolder = holder;
                    break;
                case "CorridorObjectSettings__SecondaryAlignmentElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        (instance as CorridorObjectSettings).SecondaryAlignmentElementTemplateHolder = holder;
                    break;
                }
            }

        /// <summary>
        /// Read side of SetObjectHolder. It uses the same twelve relationship names and the same
        /// forward-only rule, and returns the holder member that SetObjectHolder would write for
        /// that relationship.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
            {
            // Stays null throughout. Each match returns directly from its case, so this value is
            // returned only for an unknown name or a non-forward direction.
            IObjectHolder retVal = null;
            
            switch (relation.RelationshipClass.Name)
                {
                case "CorridorObjectSettings__TopMeshObjectSettings":
                    // Same precondition as in SetObjectHolder: on a match the as-cast result is
                    // dereferenced with no null check.
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).TopMeshObjectSettingsHolder;
                    break;
                case "CorridorObjectSettings__BottomMeshObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).BottomMeshObjectSettingsHolder;
                    break;
                case "CorridorObjectSettings__MajorContoursObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).MajorContourObjectSettingsHolder;
                    break;
                case "CorridorObjectSettings__MinorContoursObjectSettings":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).MinorContourObjectSettingsHolder;
                    break;
                case "CorridorObjectSettings__CorridorElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).CorridorElementTemplateHolder;
                    break;
                case "CorridorObjectSettings__SingleStationDropElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).SingleStationDropElementTemplateHolder;
                    break;
                case "CorridorObjectSettings__TemplateDropElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).TemplateDropElementTemplateHolder;
                    break;
                case "CorridorObjectSettings__TransitionElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).TransitionElementTemplateHolder;
                    break;
                case "CorridorObjectSettings__PointControlElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).PointControlElementTemplateHolder;
                    break;
                case "CorridorObjectSettings__KeyStationElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).KeyStationElementTemplateHolder;
                    break;
                case "CorridorObjectSettings__EndConditionExceptionElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).EndConditionExceptionElementTemplateHolder;
                    break;
                case "CorridorObjectSettings__SecondaryAlignmentElementTemplate":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                        return (instance as CorridorObjectSettings).SecondaryAlignmentElementTemplateHolder;
                    break;
                }

            // Null here means no holder applies to this relationship and direction. It is not the
            // same as a matched relationship whose holder member is null, even though the caller
            // receives the same value in both cases.
            return retVal;
            }

        }    
    }
