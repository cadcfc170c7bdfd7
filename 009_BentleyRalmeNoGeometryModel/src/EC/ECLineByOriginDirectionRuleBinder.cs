/*
 * Registers the lightweight EC class "LineByOriginDirectionRule" as a subclass of the line rule
 * class, with no properties or relationships of its own. It is created with
 * LineByOriginDirectionRule.Create as its factory on first access to Class and cached in m_class
 * for all later calls.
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
  public class ECLineByOriginDirectionRuleBinder 
   {
   const string CLASS_LineByOriginDirectionRule = "LineByOriginDirectionRule";

   static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
    public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
    get
       {
       if (null == m_class)
       {
       m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<LineByOriginDirectionRule> (CLASS_LineByOriginDirectionRule, ECLineRuleBinder.Class, LineByOriginDirectionRule.Create);
       }
        return m_class;
        }
    }
   }
}
