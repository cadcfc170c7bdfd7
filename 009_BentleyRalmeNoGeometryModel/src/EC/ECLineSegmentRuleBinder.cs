/*
 * Registers the lightweight EC class "LineSegmentRule", derived from the base start-and-end linear
 * element reference rule class. It has two option properties for how the start and end positions
 * are defined, and one relationship to a line rule. The class is built once, on first access to
 * Class, and cached. Both properties share an option type whose delegates map them to
 * StartSegmentDefinitionMethod and EndSegmentDefinitionMethod, both
 * OptionEntry<SegmentDefinitionMethod>. The holder delegates tie the "LineSegmentRule__LineRule"
 * relationship to LineRuleHolder.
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
  public class ECLineSegmentRuleBinder 
   {
   const string CLASS_LineSegmentRule = "LineSegmentRule";

   const string PROP_LineSegmentRule_StartPositionMethod = "StartPositionMethod";
   const string PROP_LineSegmentRule_EndPositionMethod = "EndPositionMethod";
    /// <summary>
    /// The values 1 and 2 are the property data that both option delegates switch on.
    /// </summary>
    private enum PropertyIndex{StartPositionMethod = 1, EndPositionMethod = 2};   
   static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;


   public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
    get
       {
       if (null == m_class)
       {
       // The parent class comes from the base start-and-end reference rule binder, and
       // LineSegmentRule.Create is the instance factory.
       m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<LineSegmentRule> (CLASS_LineSegmentRule, ECBaseStartAndEndLinElemRefHorizontalRuleBinder.Class, LineSegmentRule.Create);
       Bentley.RalmeNo.Objects.LightweightOptionType optionType = new Bentley.RalmeNo.Objects.LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
       Bentley.ECObjects.Lightweight.LightweightProperty prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LineSegmentRule_StartPositionMethod, optionType, PropertyIndex.StartPositionMethod);
      m_class.Add (prop);
      // The end property is created here but added only after the holder delegates are set, so the
      // class holds the start property first and the end property second.
      prop = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_LineSegmentRule_EndPositionMethod, optionType, PropertyIndex.EndPositionMethod);
     
       m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);

   
      m_class.Add (prop);
       }
        return m_class;
        }
        }
   //////////////////////////////////////////////////////////////////////////
   public static void GetOptionDelegate (out Bentley.RalmeNo.Objects.OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
      {
      PropertyIndex id = (PropertyIndex)propertyData;
      // Comparing the values as ints gives the same result as comparing the enum values directly.
      if ((int) PropertyIndex.StartPositionMethod == (int)id)
         {
         Bentley.RalmeNo.Objects.OptionEntry<SegmentDefinitionMethod> entry = (instanceData as LineSegmentRule).StartSegmentDefinitionMethod;
         optionEntryHandle = entry.OptionEntryHandle;
         return; 
         }
       if ((PropertyIndex.EndPositionMethod) == id)
         {
         Bentley.RalmeNo.Objects.OptionEntry<SegmentDefinitionMethod> entry = (instanceData as LineSegmentRule).EndSegmentDefinitionMethod;
         optionEntryHandle = entry.OptionEntryHandle;
         return; 
         }               
         // Any index other than the two position methods yields a null handle.
         optionEntryHandle= null;
         return;
         }
   //////////////////////////////////////////////////////////////////////////
   public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, Bentley.RalmeNo.Objects.OptionEntryHandle value)
      {
      PropertyIndex id = (PropertyIndex)propertyData;
      // Each case wraps the handle in a new OptionEntry<SegmentDefinitionMethod> that replaces the
      // previous entry; other indexes change nothing.
      switch (id)
         {
            case (PropertyIndex.StartPositionMethod):
               (instanceData as LineSegmentRule).StartSegmentDefinitionMethod = new Bentley.RalmeNo.Objects.OptionEntry<SegmentDefinitionMethod> (value);
               break;
            case PropertyIndex.EndPositionMethod:
               (instanceData as LineSegmentRule).EndSegmentDefinitionMethod = new Bentley.RalmeNo.Objects.OptionEntry<SegmentDefinitionMethod> (value);
               break;
         }
      }
   //////////////////////////////////////////////////////////////////////////
   static Bentley.RalmeNo.Objects.IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      Bentley.RalmeNo.Objects.IObjectHolder holder = null;
      // Only this relationship name is matched, in either direction, and any other name yields
      // null.
      if ("LineSegmentRule__LineRule" == relation.RelationshipClass.Name)
         {
         return (instance as LineSegmentRule).LineRuleHolder;
         }
      return holder;
      }
   static void SetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.IObjectHolder holder)
      {
      // The direction is not checked, so both directions replace the same LineRuleHolder.
      if ("LineSegmentRule__LineRule"  == relation.RelationshipClass.Name)
         {
         (instance as LineSegmentRule).LineRuleHolder = holder;
         }
      }
   }
}
