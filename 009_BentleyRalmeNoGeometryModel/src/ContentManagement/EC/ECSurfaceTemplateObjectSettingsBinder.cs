/*
 * Exposes SurfaceTemplateObjectSettings to EC through a lightweight class that is built on the
 * first read of Class and then cached. The class derives from ECApplicationObjectSettingsBinder's
 * class and registers eight properties, six boolean and two double, each tagged with a
 * PropertyIndex member. The shared typed delegates cast that tag back from propertyData and switch
 * on it to reach the matching member of the settings object. Two further delegates map four named
 * relationships, traversed Forward, to the top mesh, bottom mesh, major contour and minor contour
 * settings holders.
 */
using System;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.ContentManagementModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// Provides EC binding for <see cref="SurfaceTemplateObjectSettings"/>.
    /// </summary>
    public class ECSurfaceTemplateObjectSettingsBinder
    {
        /// <summary>
        /// Cached class, null until the first read of Class.
        /// </summary>
        private static ModelLightweightClass s_class;

        private const string CLASS_SurfaceTemplateObjectSettings = "SurfaceTemplateObjectSettings";
        /// <summary>
        /// Each EC property name is the class name, one underscore, then the member name.
        /// </summary>
        private const string PROP_SurfaceTemplateObjectSettings_TopMeshDisplay = "SurfaceTemplateObjectSettings_TopMeshDisplay";
        private const string PROP_SurfaceTemplateObjectSettings_TopMeshFeatureDefinition = "SurfaceTemplateObjectSettings_TopMeshFeatureDefinition";
        private const string PROP_SurfaceTemplateObjectSettings_BottomMeshDisplay = "SurfaceTemplateObjectSettings_BottomMeshDisplay";
        private const string PROP_SurfaceTemplateObjectSettings_BottomMeshFeatureDefinition = "SurfaceTemplateObjectSettings_BottomMeshFeatureDefinition";
        private const string PROP_SurfaceTemplateObjectSettings_ComponentsDisplay = "SurfaceTemplateObjectSettings_ComponentsDisplay";
        /// <summary>
        /// The EC name starts with "3d". The enum member and the settings property are spelled
        /// ThreeDLinearFeaturesDisplay because a C# identifier cannot begin with a digit.
        /// </summary>
        private const string PROP_SurfaceTemplateObjectSettings_3dLinearFeaturesDisplay = "SurfaceTemplateObjectSettings_3dLinearFeaturesDisplay";
        private const string PROP_SurfaceTemplateObjectSettings_MajorContourDisplay = "SurfaceTemplateObjectSettings_MajorContourDisplay";
        private const string PROP_SurfaceTemplateObjectSettings_MajorContourInterval = "SurfaceTemplateObjectSettings_MajorContourInterval";
        private const string PROP_SurfaceTemplateObjectSettings_MajorContourFeatureDefinition = "SurfaceTemplateObjectSettings_MajorContourFeatureDefinition";
        private const string PROP_SurfaceTemplateObjectSettings_MinorContourDisplay = "SurfaceTemplateObjectSettings_MinorContourDisplay";
        private const string PROP_SurfaceTemplateObjectSettings_MinorContourInterval = "SurfaceTemplateObjectSettings_MinorContourInterval";
        private const string PROP_SurfaceTemplateObjectSettings_MinorContourFeatureDefinition = "SurfaceTemplateObjectSettings_MinorContourFeatureDefinition";

        /// <summary>
        /// Tags that tell the shared delegates which member a property reaches; the members take
        /// the values 0 to 11 in declaration order. The same member has to appear in the
        /// LightweightProperty registration and as a case in the delegate. A tag with no case falls
        /// through to the default result (false or 0) or, in a setter, to no write.
        /// </summary>
        private enum PropertyIndex                
        {
            TopMeshDisplay,
            TopMeshFeatureDefinition,
            BottomMeshDisplay,
            BottomMeshFeatureDefinition,
            ComponentsDisplay,
            ThreeDLinearFeaturesDisplay,
            MajorContourDisplay,
            MajorContourInterval,
            MajorContourFeatureDefinition,
            MinorContourDisplay,
            MinorContourInterval,
            MinorContourFeatureDefinition
        }
        
        /// <summary>
        /// Returns a lightweight (EC-based) class description for this binder.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // The first read builds and registers the class, and later reads return the cached
                // object.
                if (ECSurfaceTemplateObjectSettingsBinder.s_class == null)
                {
                    // The parent is the ApplicationObjectSettings class, and new instances come
                    // from SurfaceTemplateObjectSettings.Create.
                    ECSurfaceTemplateObjectSettingsBinder.s_class = ModelLightweightClass.Create
                    (
                        ECSurfaceTemplateObjectSettingsBinder.CLASS_SurfaceTemplateObjectSettings,
                        ECClassBinder<ECApplicationObjectSettingsBinder>.Class,
                        SurfaceTemplateObjectSettings.Create
                    );

                    // One boolean type and one double type serve every property of their kind. The
                    // only per-property data is the PropertyIndex passed as the third
                    // LightweightProperty argument.
                    LightweightBooleanType booleanType    = new LightweightBooleanType   ( new LightweightBooleanType.ValueDelegate   ( ECSurfaceTemplateObjectSettingsBinder.GetBooleanDelegate ), new LightweightBooleanType.SetDelegate   ( ECSurfaceTemplateObjectSettingsBinder.SetBooleanDelegate  ) ); 
                    LightweightDoubleType  doubleType     = new LightweightDoubleType    ( new LightweightDoubleType.ValueDelegate    ( ECSurfaceTemplateObjectSettingsBinder.GetDoubleDelegate  ), new LightweightDoubleType.SetDelegate    ( ECSurfaceTemplateObjectSettingsBinder.SetDoubleDelegate   ) ); 

                    // Example: for the BottomMeshDisplay property the delegates receive
                    // PropertyIndex.BottomMeshDisplay as propertyData, so a boolean write of true
                    // ends in instance.BottomMeshDisplay = true. The tag, not the position in this
                    // list, selects the member.
                    ECSurfaceTemplateObjectSettingsBinder.s_class.Add(new LightweightProperty(ECSurfaceTemplateObjectSettingsBinder.PROP_SurfaceTemplateObjectSettings_BottomMeshDisplay               , booleanType, ECSurfaceTemplateObjectSettingsBinder.PropertyIndex.BottomMeshDisplay             ));
                    ECSurfaceTemplateObjectSettingsBinder.s_class.Add(new LightweightProperty(ECSurfaceTemplateObjectSettingsBinder.PROP_SurfaceTemplateObjectSettings_ComponentsDisplay              , booleanType, ECSurfaceTemplateObjectSettingsBinder.PropertyIndex.ComponentsDisplay            ));
                    ECSurfaceTemplateObjectSettingsBinder.s_class.Add(new LightweightProperty(ECSurfaceTemplateObjectSettingsBinder.PROP_SurfaceTemplateObjectSettings_3dLinearFeaturesDisplay        , booleanType, ECSurfaceTemplateObjectSettingsBinder.PropertyIndex.ThreeDLinearFeaturesDisplay   ));
                    ECSurfaceTemplateObjectSettingsBinder.s_class.Add(new LightweightProperty(ECSurfaceTemplateObjectSettingsBinder.PROP_SurfaceTemplateObjectSettings_TopMeshDisplay                  , booleanType, ECSurfaceTemplateObjectSettingsBinder.PropertyIndex.TopMeshDisplay               ));
                    ECSurfaceTemplateObjectSettingsBinder.s_class.Add(new LightweightProperty(ECSurfaceTemplateObjectSettingsBinder.PROP_SurfaceTemplateObjectSettings_MajorContourDisplay            , booleanType, ECSurfaceTemplateObjectSettingsBinder.PropertyIndex.MajorContourDisplay          ));
                    ECSurfaceTemplateObjectSettingsBinder.s_class.Add(new LightweightProperty(ECSurfaceTemplateObjectSettingsBinder.PROP_SurfaceTemplateObjectSettings_MinorContourDisplay            , booleanType, ECSurfaceTemplateObjectSettingsBinder.PropertyIndex.MinorContourDisplay          ));
                    // Both intervals use doubleType, so they are served by GetDoubleDelegate and
                    // SetDoubleDelegate rather than the boolean pair.
                    ECSurfaceTemplateObjectSettingsBinder.s_class.Add(new LightweightProperty(ECSurfaceTemplateObjectSettingsBinder.PROP_SurfaceTemplateObjectSettings_MajorContourInterval           , doubleType , ECSurfaceTemplateObjectSettingsBinder.PropertyIndex.MajorContourInterval         ));
                    ECSurfaceTemplateObjectSettingsBinder.s_class.Add(new LightweightProperty(ECSurfaceTemplateObjectSettingsBinder.PROP_SurfaceTemplateObjectSettings_MinorContourInterval           , doubleType , ECSurfaceTemplateObjectSettingsBinder.PropertyIndex.MinorContourInterval         ));
                    
                    // Relationship holders are resolved by name through the two delegates at the
                    // end of this class.
                    ECSurfaceTemplateObjectSettingsBinder.s_class.SetObjectHolderDelegates(new SetObjectHolderDelegate               (ECSurfaceTemplateObjectSettingsBinder.SetObjectHolder), new GetObjectHolderDelegate               (ECSurfaceTemplateObjectSettingsBinder.GetObjectHolder));
                }

                return ECSurfaceTemplateObjectSettingsBinder.s_class;
            }
        }



        /// <summary>
        /// Returns the boolean member named by the tag; the result depends only on instanceData and
        /// propertyData. If instanceData is not a SurfaceTemplateObjectSettings, the as cast yields
        /// null and false is returned. A tag without a boolean case, such as MajorContourInterval,
        /// also yields false, so a false result does not show whether the member was read.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            SurfaceTemplateObjectSettings instance = instanceData as SurfaceTemplateObjectSettings;
            
            if (null != instance)
                {
                PropertyIndex index = (PropertyIndex)propertyData;
                
                switch (index)
                    {
                    case PropertyIndex.BottomMeshDisplay                : return instance.BottomMeshDisplay;
                    case PropertyIndex.ComponentsDisplay                : return instance.ComponentsDisplay;
                    case PropertyIndex.ThreeDLinearFeaturesDisplay      : return instance.ThreeDLinearFeaturesDisplay;
                    case PropertyIndex.TopMeshDisplay                   : return instance.TopMeshDisplay;
                    case PropertyIndex.MajorContourDisplay              : return instance.MajorContourDisplay;
                    case PropertyIndex.MinorContourDisplay              : return instance.MinorContourDisplay;
                    }
                }
            return false;
        }

        /// <summary>
        /// Writes value to the boolean member named by the tag. An instance of another type, or a
        /// tag without a boolean case, leaves everything unchanged and reports nothing.
        /// </summary>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            SurfaceTemplateObjectSettings instance = instanceData as SurfaceTemplateObjectSettings;
            
            if (null != instance)
                {
                PropertyIndex index = (PropertyIndex)propertyData;
                
                switch (index)
                    {
                    case PropertyIndex.BottomMeshDisplay                : instance.BottomMeshDisplay              = value;   break;
                    case PropertyIndex.ComponentsDisplay                : instance.ComponentsDisplay              = value;   break;
                    case PropertyIndex.ThreeDLinearFeaturesDisplay      : instance.ThreeDLinearFeaturesDisplay    = value;   break;
                    case PropertyIndex.TopMeshDisplay                   : instance.TopMeshDisplay                 = value;   break;
                    case PropertyIndex.MajorContourDisplay              : instance.MajorContourDisplay            = value;   break;
                    case PropertyIndex.MinorContourDisplay              : instance.MinorContourDisplay            = value;   break;
                    }
                }
        }

        /// <summary>
        /// Returns the interval named by the tag, or 0 for an instance of another type or a
        /// non-interval tag. A returned 0 therefore looks the same as an interval actually stored
        /// as 0.
        /// </summary>
        private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            SurfaceTemplateObjectSettings instance = instanceData as SurfaceTemplateObjectSettings;
            
            if (null != instance)
                {
                PropertyIndex index = (PropertyIndex)propertyData;
                
                switch (index)
                    {
                    case PropertyIndex.MajorContourInterval             : return instance.MajorContourInterval;
                    case PropertyIndex.MinorContourInterval             : return instance.MinorContourInterval;
                    }
                }
            return 0;
        }

        /// <summary>
        /// Stores value as given in the named interval; for example, 2.5 written through the
        /// MajorContourInterval tag sets instance.MajorContourInterval to 2.5. An instance of
        /// another type or any other tag is a silent no-op.
        /// </summary>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            SurfaceTemplateObjectSettings instance = instanceData as SurfaceTemplateObjectSettings;
            
            if (null != instance)
                {
                PropertyIndex index = (PropertyIndex)propertyData;
                
                switch (index)
                    {
                    case PropertyIndex.MajorContourInterval             : instance.MajorContourInterval     = value;        break;
                    case PropertyIndex.MinorContourInterval             : instance.MinorContourInterval     = value;        break;
                    }
                }
        }

        /// <summary>
        /// Stores holder on the settings object when the relationship name matches and the relation
        /// is traversed Forward; other names or directions return without change. Minor is tested
        /// before Major here and after it in GetObjectHolder, but the four names are distinct, so
        /// the order of the tests does not change the outcome. Unlike the property delegates, this
        /// method uses a direct cast, which throws InvalidCastException for an instance of another
        /// type once a name has matched.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            String relName = relation.RelationshipClass.Name;
            if      ("SurfaceTemplateObjectSettings__TopMeshObjectSettings"         == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((SurfaceTemplateObjectSettings)instance).TopMeshObjectSettingsHolder        = holder;  }
            else if ("SurfaceTemplateObjectSettings__BottomMeshObjectSettings"      == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((SurfaceTemplateObjectSettings)instance).BottomMeshObjectSettingsHolder     = holder;  }
            else if ("SurfaceTemplateObjectSettings__MinorContoursObjectSettings"   == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((SurfaceTemplateObjectSettings)instance).MinorContourObjectSettingsHolder     = holder;  }
            else if ("SurfaceTemplateObjectSettings__MajorContoursObjectSettings"   == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((SurfaceTemplateObjectSettings)instance).MajorContourObjectSettingsHolder     = holder;  }

  
            return;
        }
                
        /// <summary>
        /// Returns the holder for a matching name traversed Forward. For example,
        /// "SurfaceTemplateObjectSettings__TopMeshObjectSettings" gives TopMeshObjectSettingsHolder
        /// only in the Forward direction, and any other name or direction falls through to the null
        /// below.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;
            String relName = relation.RelationshipClass.Name;
            
            if      ("SurfaceTemplateObjectSettings__TopMeshObjectSettings"         == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((SurfaceTemplateObjectSettings)instance).TopMeshObjectSettingsHolder;    } 
            else if ("SurfaceTemplateObjectSettings__BottomMeshObjectSettings"      == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((SurfaceTemplateObjectSettings)instance).BottomMeshObjectSettingsHolder; } 
            else if ("SurfaceTemplateObjectSettings__MajorContoursObjectSettings"   == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((SurfaceTemplateObjectSettings)instance).MajorContourObjectSettingsHolder; } 
            else if ("SurfaceTemplateObjectSettings__MinorContoursObjectSettings"   == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((SurfaceTemplateObjectSettings)instance).MinorContourObjectSettingsHolder; }  

            return objectHolder;
        }  


    }

}
