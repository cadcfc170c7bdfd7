/*
 * Provides the concrete lightweight EC class for ProfileCurve2ThroughPointsStartSlopeRule, derived
 * from the class of ECProfileCurve2ThroughPointsRuleBinder, just like the end-slope variant. The
 * definition is built on the first access and reused afterwards.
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
// ECProfileCurve2ThroughPointsStartSlopeRuleBinder
//*******************************************************************************
public class ECProfileCurve2ThroughPointsStartSlopeRuleBinder
  {
  #region Class
  static private ModelLightweightClass m_class = null ;
  private const string CLASS_ProfileCurve2ThroughPointsStartSlopeRule = "ProfileCurve2ThroughPointsStartSlopeRule" ;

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
        // ProfileCurve2ThroughPointsStartSlopeRule.Create(); no properties of its own are added.
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileCurve2ThroughPointsStartSlopeRule>(CLASS_ProfileCurve2ThroughPointsStartSlopeRule, lcwBaseCurve2PointsRuleClass, delegate()
          {
          return (ProfileCurve2ThroughPointsStartSlopeRule.Create());
          });
        }
      return m_class;
      }
    }
  } ;  // ECProfileCurve2ThroughPointsStartSlopeRuleBinder
#endregion Class

} ;  // Namespace
