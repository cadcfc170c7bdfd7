/*
 * Registers the lightweight EC class "IntervalMarkerDefinitionRuleInterest", derived from the
 * time-stamped rule interest class. It has two option properties (Method and ExtensionMethod), one
 * integer property (IntervalTag) and one relationship to a held 2D point entity. The Class getter
 * builds the class on first access and caches it. The option delegates map a PropertyIndex to the
 * ExtendOrTrimMethod or ExtensionType entry and pass handles in and out. The integer delegates act
 * only on IntervalTag, and the holder delegates recognise a single relationship name.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.RalmeNo.Geometry;
namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECIntervalMarkerDefinitionRuleInterestBinder 
   {
   const string CLASS_IntervalMarkerDefinitionRuleInterest = "IntervalMarkerDefinitionRuleInterest";
   const string PROP_IntervalMarkerDefinitionRuleInterest_Method = "IntervalMarkerDefinitionRuleInterest_Method";
   const string PROP_IntervalMarkerDefinitionRuleInterest_IntervalTag = "IntervalMarkerDefinitionRuleInterest_IntervalTag";
   const string PROP_IntervalMarkerDefinitionRuleInterest_ExtensionMethod = "IntervalMarkerDefinitionRuleInterest_ExtensionMethod";
   /// <summary>
   /// The values start at zero (Method 0, IntervalTag 1, ExtensionMethod 2) and serve as the
   /// property data that every delegate switches on.
   /// </summary>
   private enum PropertyIndex{Method, IntervalTag, ExtensionMethod};   
   static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
    public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
    get
       {
       if (null == m_class)
       {
       // The parent class comes from the time-stamped rule interest binder, and
       // IntervalMarkerDefinitionRuleInterest.Create is the instance factory.
       m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<IntervalMarkerDefinitionRuleInterest> (CLASS_IntervalMarkerDefinitionRuleInterest, ECTimeStampedRuleInterestBinder.Class, IntervalMarkerDefinitionRuleInterest.Create);
       // One option type is shared by both option properties, and one Int32 type is used for the
       // tag.
       Bentley.RalmeNo.Objects.LightweightOptionType optionType = new Bentley.RalmeNo.Objects.LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
       Bentley.ECObjects.Lightweight.LightweightInt32Type intType = new Bentley.ECObjects.Lightweight.LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
       Bentley.ECObjects.Lightweight.LightweightProperty prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_IntervalMarkerDefinitionRuleInterest_Method, optionType, PropertyIndex.Method);
       m_class.Add (prop);
        // Properties are added in the order Method, ExtensionMethod, IntervalTag, which does not
        // follow the enum order.
        prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_IntervalMarkerDefinitionRuleInterest_ExtensionMethod, optionType, PropertyIndex.ExtensionMethod);
       m_class.Add (prop);

       prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_IntervalMarkerDefinitionRuleInterest_IntervalTag, intType, PropertyIndex.IntervalTag);
       m_class.Add (prop);

       // Holder delegates are registered after all properties are added.
       m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
       }
            
        return m_class;
        }
        }
   //////////////////////////////////////////////////////////////////////////
   public static void GetOptionDelegate (out Bentley.RalmeNo.Objects.OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
      {
      PropertyIndex id = (PropertyIndex)propertyData;
      if (PropertyIndex.Method == id)
         {
         // Method maps to the ExtendOrTrimMethod entry, typed over
         // IntervalMarkerDefinition.ExtendOrTrimMethod, and only its handle is handed out.
         Bentley.RalmeNo.Objects.OptionEntry<IntervalMarkerDefinition.ExtendOrTrimMethod> entry = (instanceData as IntervalMarkerDefinitionRuleInterest).ExtendOrTrimMethod;
         optionEntryHandle = entry.OptionEntryHandle;
         return; 
         }     
         
       // ExtensionMethod maps to the ExtensionType entry, typed over ExtendType.
       if (PropertyIndex.ExtensionMethod == id)
         {
         Bentley.RalmeNo.Objects.OptionEntry<ExtendType> entry = (instanceData as IntervalMarkerDefinitionRuleInterest).ExtensionType;
         optionEntryHandle = entry.OptionEntryHandle;
         return; 
         }  
                
         // Any other index, IntervalTag included, yields a null handle.
         optionEntryHandle= null;
         return;
         }
   //////////////////////////////////////////////////////////////////////////
   public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, Bentley.RalmeNo.Objects.OptionEntryHandle value)
      {
      PropertyIndex id = (PropertyIndex)propertyData;
      // Each case wraps the incoming handle in a new OptionEntry of the member's enum type and
      // assigns it, replacing the previous entry; other indexes change nothing.
      switch (id)
         {
            case PropertyIndex.Method:
               (instanceData as IntervalMarkerDefinitionRuleInterest).ExtendOrTrimMethod = new Bentley.RalmeNo.Objects.OptionEntry<IntervalMarkerDefinition.ExtendOrTrimMethod> (value);
               break;
            case PropertyIndex.ExtensionMethod:
               (instanceData as IntervalMarkerDefinitionRuleInterest).ExtensionType = new Bentley.RalmeNo.Objects.OptionEntry<ExtendType> (value);
               break;
         }
      }
   static int  GetInt32Delegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue  propVal)
      {
      PropertyIndex id = (PropertyIndex)propertyData;
      int intValue = 0;
      // Only IntervalTag is read, and any other index falls through to the preset 0.
      if (PropertyIndex.IntervalTag == id)
        {
         return (instanceData as IntervalMarkerDefinitionRuleInterest).IntervalTag;

        }
         return intValue;
      }
   static void SetInt32Delegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue  propVal, int value)
      {
      PropertyIndex id = (PropertyIndex)propertyData;
      
      // Writes for any index other than IntervalTag are ignored.
      if (PropertyIndex.IntervalTag == id)
        {
         (instanceData as IntervalMarkerDefinitionRuleInterest).IntervalTag = value;

        }
      }
   //////////////////////////////////////////////////////////////////////////
   static Bentley.RalmeNo.Objects.IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      Bentley.RalmeNo.Objects.IObjectHolder holder = null;
      // Only the holding relationship is matched, in either direction, and any other name yields
      // null.
      if ("IntervalMarkerDefinitionRuleInterest__PointEntity2d_Holding" == relation.RelationshipClass.Name)
         {
         return (instance as IntervalMarkerDefinitionRuleInterest).HeldPointEntity2dHolder;
         }
      return holder;
      }
   static void SetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.IObjectHolder holder)
      {
      // The relationship direction is not checked, so both directions replace the same holder.
      if ("IntervalMarkerDefinitionRuleInterest__PointEntity2d_Holding"  == relation.RelationshipClass.Name)
         {
         (instance as IntervalMarkerDefinitionRuleInterest).HeldPointEntity2dHolder = holder;
         }
      }
   }
}
