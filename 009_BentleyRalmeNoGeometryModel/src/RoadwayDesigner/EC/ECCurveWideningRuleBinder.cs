/*
 * Exposes CurveWideningRule objects as a lightweight EC class named CurveWideningRule. It is built
 * on the first access of Class from the ECBaseCorridorElementRuleBinder class, with
 * CurveWideningRule.Create as the factory, then cached, and it adds no properties or delegates.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
   {
   public class ECCurveWideningRuleBinder
      {
      private  const string                  CLASS_CurveWideningRule = "CurveWideningRule";
      private  static ModelLightweightClass  m_class;

      public static ModelLightweightClass Class
         {
         get
            {
            if (null == m_class)
               {
               m_class = ModelLightweightClass.Create<CurveWideningRule> (CLASS_CurveWideningRule, ECBaseCorridorElementRuleBinder.Class, true, CurveWideningRule.Create);
               }
            return m_class;
            }
         }
      }
   }
