/*
 * Provides the concrete lightweight EC class for ProfileCurve2ThroughPointsElementRule, derived
 * from the class of ECProfileCurve2ThroughPointsRuleBinder. The definition is built on the first
 * read of Class and cached in m_class.
 */
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;


namespace Bentley.RalmeNo.GeometryModel.EC
{
//*******************************************************************************
// ECProfileCurve2ThroughPointsElementRuleBinder
//*******************************************************************************
public class ECProfileCurve2ThroughPointsElementRuleBinder
  {
  #region Class
  static private ModelLightweightClass m_class = null ;
  private const string CLASS_ProfileCurve2ThroughPointsElementRule = "ProfileCurve2ThroughPointsElementRule" ;

  public static ModelLightweightClass Class
    {
    get
      {
      if ( null == m_class )
        {
        // The parent's Class is read first so that the base definition exists before this class is
        // derived from it.
        ModelLightweightClass lcwBaseCurve2PointsRuleClass = ECProfileCurve2ThroughPointsRuleBinder.Class;

        // Instances are made by the factory delegate through
        // ProfileCurve2ThroughPointsElementRule.Create(), and no properties are added here.
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileCurve2ThroughPointsElementRule>(CLASS_ProfileCurve2ThroughPointsElementRule, lcwBaseCurve2PointsRuleClass, delegate()
          {
          return (ProfileCurve2ThroughPointsElementRule.Create());
          });
        }
      return m_class;
      }
    }
  #endregion Class
  }  // ECProfileCurve2ThroughPointsElementRuleBinder

} ;  // Namespace
