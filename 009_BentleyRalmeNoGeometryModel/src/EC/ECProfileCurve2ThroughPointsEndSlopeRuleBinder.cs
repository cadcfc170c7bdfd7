/*
 * Provides the concrete lightweight EC class for ProfileCurve2ThroughPointsEndSlopeRule, derived
 * from the same parent as the start-slope and element variants, the class of
 * ECProfileCurve2ThroughPointsRuleBinder. It is built lazily and cached in m_class.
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
// ECProfileCurve2ThroughPointsEndSlopeRuleBinder
//*******************************************************************************
public class ECProfileCurve2ThroughPointsEndSlopeRuleBinder
  {
  #region Class
  static private ModelLightweightClass m_class = null ;
  private const string CLASS_ProfileCurve2ThroughPointsEndSlopeRule = "ProfileCurve2ThroughPointsEndSlopeRule" ;

  public static ModelLightweightClass Class
    {
    get
      {
      if ( null == m_class )
        {
        // The parent's Class is read first so that the base definition exists before this class is
        // derived from it.
        ModelLightweightClass lcwBaseCurve2PointsRuleClass = ECProfileCurve2ThroughPointsRuleBinder.Class;

        // The factory delegate creates instances through
        // ProfileCurve2ThroughPointsEndSlopeRule.Create(); no properties are added beyond the
        // parent's.
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileCurve2ThroughPointsEndSlopeRule>(CLASS_ProfileCurve2ThroughPointsEndSlopeRule, lcwBaseCurve2PointsRuleClass, delegate()
          {
          return (ProfileCurve2ThroughPointsEndSlopeRule.Create());
          });
        }
      return m_class;
      }
    }
  #endregion Class
  } ;  // ECProfileCurve2ThroughPointsEndSlopeRuleBinder

} ;  // Namespace
