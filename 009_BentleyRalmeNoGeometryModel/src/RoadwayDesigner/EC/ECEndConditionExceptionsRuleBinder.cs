/*
 * Exposes EndConditionExceptionsRule objects as a lightweight EC class named
 * EndConditionExceptionsRule. It is created once, on the first access of Class, from the
 * ECBaseCorridorElementRuleBinder class with EndConditionExceptionsRule.Create as the factory, and
 * is cached with no added properties.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
   {
   public class ECEndConditionExceptionsRuleBinder
      {
      private const string CLASS_EndConditionExceptionsRule = "EndConditionExceptionsRule";
      private static ModelLightweightClass m_class;

      public static ModelLightweightClass Class
         {
         get
            {
            if (null == m_class)
               {
               m_class = ModelLightweightClass.Create<EndConditionExceptionsRule> (CLASS_EndConditionExceptionsRule, ECBaseCorridorElementRuleBinder.Class, true, EndConditionExceptionsRule.Create);
               }

            return m_class;
            }
         }
      }
   }
