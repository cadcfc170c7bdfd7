/*
 * Provides the concrete lightweight EC class for ProfileByLinearPointCollectionEntityRule, derived
 * from the class of ECBaseProfileEntityRuleBinder.
 */
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;


namespace Bentley.RalmeNo.GeometryModel.EC
{
public class ECProfileByLinearPointCollectionEntityRuleBinder
  {
  #region Class
    private const string CLASS_ProfileByLinearPointCollectionEntityRule = "ProfileByLinearPointCollectionEntityRule";
    static private ModelLightweightClass  m_class = null ;
    public  static ModelLightweightClass  Class
      {
      get
        {
        // The definition is built lazily on the first access and cached, so later reads return the
        // same object.
        if (null == m_class)
          {
          ModelLightweightClass baseLightweightClass = ECBaseProfileEntityRuleBinder.Class;
          // The factory delegate creates new rule objects through
          // ProfileByLinearPointCollectionEntityRule.Create(); the class adds nothing beyond what
          // its parent defines.
          m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileByLinearPointCollectionEntityRule>
          (
            CLASS_ProfileByLinearPointCollectionEntityRule,
            baseLightweightClass,
            delegate()
              {
              return (ProfileByLinearPointCollectionEntityRule.Create());
              }
          );  // we do not have any property yet here.
          }
        return m_class ;
        }
      }
    #endregion Class
  }


} ;  // Namespace
