/*
 * Registers the lightweight EC class "IntervalDefinitionRule", derived from the enhanced rule
 * class, and ties one relationship to the rule's ElementToTrimHolder. The class is created on
 * first access to Class and cached in m_class. Its object holder delegates match the relationship
 * by class name and direction. Only the backward direction of
 * "LinearEntity2d__IntervalDefinitionRule" reads or replaces the holder.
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
internal static class ECIntervalDefinitionRuleBinder 
   {
    private const string CLASS_IntervalDefinitionRule = "IntervalDefinitionRule";
    private const string PROP_IntervalDefinitionRule_ReverseStatus = "ReverseStatus";
  
    static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

    internal static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
        get
         {
         if (null == m_class)
            {
            // The parent class is reached through the generic ECClassBinder over the enhanced rule
            // binder, and IntervalDefinitionRule.Create is the factory for new instances.
            m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<IntervalDefinitionRule> (CLASS_IntervalDefinitionRule, Bentley.RalmeNo.Objects.ECClassBinder<Bentley.RalmeNo.Model.EC.ECEnhancedRuleBinder>.Class, IntervalDefinitionRule.Create);
            // The setter is passed first and the getter second.
            m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
            }
            
         return m_class;
         }
      }
   // Get/Set Element Holder: ElementToTrim
   static Bentley.RalmeNo.Objects.IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
      {
      // The name match is exact and case-sensitive.
      if ("LinearEntity2d__IntervalDefinitionRule" == relation.RelationshipClass.Name)
         {
         RelatedInstanceDirection direction = relation.RelatedDirection;
           if (direction == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward )
               {
               return (instance as IntervalDefinitionRule).ElementToTrimHolder;
               }
         
         }
      // Reached for any other relationship name, or for the forward direction of the matching one.
      return null;
         
      }
   static void SetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.IObjectHolder holder)
      {
      if ("LinearEntity2d__IntervalDefinitionRule" == relation.RelationshipClass.Name)
      {
      RelatedInstanceDirection direction = relation.RelatedDirection;
      // The forward direction leaves the holder unchanged.
      if (direction == Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward)
          {
          (instance as IntervalDefinitionRule).ElementToTrimHolder = holder;
          }
      }
      }

   }
}
