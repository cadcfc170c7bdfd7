/*
 * Supplies the concrete lightweight EC class for ProfileCurveVCParameterElementRule, derived
 * directly from the class of ECProfileCurveBaseRuleBinder.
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
public class ECProfileCurveVCParameterElementRuleBinder
  {
  #region Class
  static private ModelLightweightClass m_class = null ;
  private const string CLASS_ProfileCurveVCParameterElementRule = "ProfileCurveVCParameterElementRule" ;
  public  static ModelLightweightClass Class
    {
    get
      {
      // The definition is built on the first read of Class and cached in m_class.
      if ( null == m_class )
        {
        ModelLightweightClass profileCurveBaseRuleClass = ECProfileCurveBaseRuleBinder.Class;
        // The factory delegate creates instances through
        // ProfileCurveVCParameterElementRule.Create(), and the class has no properties of its own.
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileCurveVCParameterElementRule> ( CLASS_ProfileCurveVCParameterElementRule, profileCurveBaseRuleClass, 
          delegate()
            {
            return ( ProfileCurveVCParameterElementRule.Create() ) ;
            }
          );
        }
      return m_class;
      }
    }
  #endregion Class
  }  // ECProfileCurveVCParameterElementRuleBinder


} ;  // Namespace
