/*
 * Publishes the abstract lightweight EC class for ProfileCurve2ElementsRule, derived from the
 * class of ECProfileCurveBaseRuleBinder and built once, on the first use of Class. The binders for
 * ProfileCurveThroughPoint2ElementsRule and ProfileCurveVCParameter2ElementsRule use it as their
 * parent.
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
public class ECProfileCurve2ElementsRuleBinder
  {
  #region Class
  static private ModelLightweightClass m_class = null ;
  private const string CLASS_ProfileCurve2ElementsRule = "ProfileCurve2ElementsRule" ;
  public  static ModelLightweightClass Class
    {
    get
      {
      if ( null == m_class )
        {
        ModelLightweightClass profileCurveBaseRuleClass = ECProfileCurveBaseRuleBinder.Class;
        // The class is abstract, so it is created without a factory delegate, and it has no
        // properties of its own.
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<ProfileCurve2ElementsRule> ( CLASS_ProfileCurve2ElementsRule, profileCurveBaseRuleClass );
        }
      return m_class;
      }
    }
  #endregion Class
  }  // ECProfileCurve2ElementsRuleBinder


} ;  // Namespace
