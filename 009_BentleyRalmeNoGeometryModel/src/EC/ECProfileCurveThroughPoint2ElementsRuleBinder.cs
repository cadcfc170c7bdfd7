/*
 * Supplies the concrete lightweight EC class for ProfileCurveThroughPoint2ElementsRule, derived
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
public class ECProfileCurveThroughPoint2ElementsRuleBinder
  {
  #region Class
  static private ModelLightweightClass m_class = null ;
  private const string CLASS_ProfileCurveThroughPoint2ElementsRule = "ProfileCurveThroughPoint2ElementsRule" ;
  public  static ModelLightweightClass Class
    {
    get
      {
      // The definition is created on the first read and cached in m_class, so every later read
      // returns the same object.
      if ( null == m_class )
        {
        ModelLightweightClass profileCurveBaseRuleClass = ECProfileCurve2ElementsRuleBinder.Class;
        // The factory delegate builds new instances through
        // ProfileCurveThroughPoint2ElementsRule.Create(), and the class adds no properties of its
        // own.
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileCurveThroughPoint2ElementsRule> ( CLASS_ProfileCurveThroughPoint2ElementsRule, profileCurveBaseRuleClass, 
          delegate()
            {
            return ( ProfileCurveThroughPoint2ElementsRule.Create() ) ;
            }
          );
        }
      return m_class;
      }
    }
  #endregion Class
  }  // ECProfileCurveThroughPoint2ElementsRuleBinder


} ;  // Namespace
