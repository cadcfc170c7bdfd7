/*
 * Supplies the lightweight EC class for ComplexProfileToProfilesRuleEntry, derived from the class
 * of ECComplexRuleEntryBinder and adding no properties. The definition is created on the first
 * access to Class and cached in m_class.
 */
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions ;

using LwProperty      = Bentley.ECObjects.Lightweight.LightweightProperty ;

namespace Bentley.RalmeNo.GeometryModel.EC
  {
public class ECComplexProfileToProfilesRuleEntryBinder
  {
  #region Class
  private const string CLASS_ComplexProfileToProfilesRuleEntry  = "ComplexProfileToProfilesRuleEntry" ;
  static ModelLightweightClass  m_class = null ;
  public static ModelLightweightClass Class
    {
    get
      {
      if ( null == m_class )
        {
        ModelLightweightClass baseLightweightClass = ECComplexRuleEntryBinder.Class;
        // This class is concrete, so it gets a factory delegate that builds instances through
        // ComplexProfileToProfilesRuleEntry.Create().
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ComplexProfileToProfilesRuleEntry>(CLASS_ComplexProfileToProfilesRuleEntry, baseLightweightClass, delegate()
          {
            return (ComplexProfileToProfilesRuleEntry.Create());
          });

        }
      return m_class;
      }
    }
  #endregion Class

  }  // ECComplexProfileToProfilesRuleEntryBinder


} ;  // Namespace
