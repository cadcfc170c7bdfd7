/*
 * Supplies the concrete lightweight EC class for ProfileCurveVCParameter2ElementsRule, derived
 * from the abstract class built by ECProfileCurve2ElementsRuleBinder.
 */
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;
using LwProperty      = Bentley.ECObjects.Lightweight.LightweightProperty ;

namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECProfileCurveVCParameter2ElementsRuleBinder
  {
  #region Class
  static private ModelLightweightClass m_class = null ;
  private const string CLASS_ProfileCurveVCParameter2ElementsRule = "ProfileCurveVCParameter2ElementsRule" ;
  public  static ModelLightweightClass Class
    {
    get
      {
      // The definition is built on the first read of Class and cached, so every later read returns
      // the same object.
      if ( null == m_class )
        {
        ModelLightweightClass profileCurveBaseRuleClass = ECProfileCurve2ElementsRuleBinder.Class;
        // The factory delegate builds new instances through
        // ProfileCurveVCParameter2ElementsRule.Create(); no properties are added here.
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileCurveVCParameter2ElementsRule> ( CLASS_ProfileCurveVCParameter2ElementsRule, profileCurveBaseRuleClass, 
          delegate()
            {
            return ( ProfileCurveVCParameter2ElementsRule.Create() ) ;
            }
          );
        }
      return m_class;
      }
    }
  #endregion Class
  }  // ECProfileCurveVCParameter2ElementsRuleBinder


} ;  // Namespace
