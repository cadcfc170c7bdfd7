/*
 * Builds, once on first read of Class, the lightweight EC class for RuleAssociatorBase. The class
 * is derived from the ECEnhancedRuleBinder class, created through RuleAssociatorBase.Create and
 * flagged as a graphic attribute. The private constructor and the sealed modifier leave the static
 * Class getter as the binder's only use.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.XML;
using Bentley.EC.Persistence.Operations;
using Bentley.EC.Persistence.Query;
using Bentley.Geometry;
using Bentley.GeoCoordinatesNET;
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.Model.EC
{
public sealed class ECRuleAssociatorBaseBinder 
  {
    private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
    private const string CLASS_RuleAssociatorBase = "RuleAssociatorBase";

    private ECRuleAssociatorBaseBinder()
      {
      } 
    public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
      {
      get
        {
        if (m_class == null)
          {
          m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create <RuleAssociatorBase> (CLASS_RuleAssociatorBase, ECClassBinder <ECEnhancedRuleBinder>.Class, RuleAssociatorBase.Create);
          Bentley.RalmeNo.Objects.ECHelpers.SetClassIsGraphicAttribute (m_class);
          }
        return m_class;
        }
      }
    }
}
