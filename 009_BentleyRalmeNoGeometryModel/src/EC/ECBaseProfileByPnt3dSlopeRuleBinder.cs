/*
 * Builds the abstract lightweight EC class that describes BaseProfileByPnt3dSlopeRule. It is built
 * once, on the first request, and derived from the class published by
 * ECBaseProfileEntityRuleBinder, with no properties of its own.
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
//*******************************************************************************
// ECBaseProfileByPnt3dSlopeRuleBinder
//*******************************************************************************
public class  ECBaseProfileByPnt3dSlopeRuleBinder
  {
  #region Class
  private const string CLASS_BaseProfileByPnt3dSlopeRule  = "BaseProfileByPnt3dSlopeRule" ;

  static private ModelLightweightClass  m_class = null ;

  public static ModelLightweightClass Class
    {
    get
      {
      // The class is built lazily on the first get and cached in m_class, so later gets return the
      // same object. It is made with CreateAbstract and no factory delegate, unlike the concrete
      // rule classes, which pass a Create() delegate.
      if ( null == m_class )
        {
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<BaseProfileByPnt3dSlopeRule> ( CLASS_BaseProfileByPnt3dSlopeRule, ECBaseProfileEntityRuleBinder.Class );
        }
      return ( m_class );
      }
    }
  #endregion Class
  }  // static class ECBaseProfileByPnt3dSlopeRuleBinder

} ;  // Namespace
