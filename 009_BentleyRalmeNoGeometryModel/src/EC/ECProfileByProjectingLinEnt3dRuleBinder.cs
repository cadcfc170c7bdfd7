/*
 * Supplies the concrete lightweight EC class for ProfileByProjectingLinEnt3dRule, derived from the
 * class of ECBaseProfileByRangeOffsetRuleBinder, and adds one boolean property, IsRange. The
 * property uses a LightweightEntryStructType<BoolEntry> whose get and set delegates switch on the
 * property's tag to read or write the rule's IsRange entry. The definition is built on the first
 * read of Class, marked for persistence in the master model, and then cached.
 */
using System ;
using Bentley.ECObjects.Instance ;
using Bentley.ECObjects.Schema ;
using Bentley.ECObjects.Lightweight ;

using Bentley.RalmeNo.Objects ;
using Bentley.RalmeNo.Formatting ;
using Bentley.RalmeNo.LinearGeometry ;


using LwProperty     = Bentley.ECObjects.Lightweight.LightweightProperty ;


namespace Bentley.RalmeNo.GeometryModel.EC
{
//*******************************************************************************
// ECProfileByProjectingLinEnt3dRuleBinder
//*******************************************************************************
public static class  ECProfileByProjectingLinEnt3dRuleBinder
  {
  #region Class
  private const string CLASS_ProfileByProjectingLinEnt3dRule            = "ProfileByProjectingLinEnt3dRule" ;
  private const string PROP_ProfileByProjectingLinEnt3dRule_IsRange     = "IsRange" ;

  /// <summary>
  /// IsRange is tagged 1; this is the propertyData value that the bool delegates receive.
  /// </summary>
  enum  PropertyIndex : int
    {
    IsRange = 1
    }
  
  static private ModelLightweightClass  m_class = null ;

  public static new ModelLightweightClass Class
    {
    get
      {
      if ( null == m_class )
        {
        ModelLightweightClass baseLightweightClass = ECBaseProfileByRangeOffsetRuleBinder.Class;
        m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfileByProjectingLinEnt3dRule> ( CLASS_ProfileByProjectingLinEnt3dRule,
                baseLightweightClass,delegate() { return (ProfileByProjectingLinEnt3dRule.Create()); }
                                      );
        ECHelpers.SetRuleShouldBePersistedInMasterModel ( m_class ) ;
        LightweightEntryStructType<BoolEntry>.ValueDelegate  getDelegate1 = GetBoolDelegate ;
        LightweightEntryStructType<BoolEntry>.SetDelegate    setDelegate1 = SetBoolDelegate ;
        // The boolean property uses a struct-entry type instead of the option type that the other
        // binders use for enumerated choices.
        LightweightEntryStructType<BoolEntry>                boolLwt      = new LightweightEntryStructType<BoolEntry> ( getDelegate1, setDelegate1 ) ;
        LwProperty lwp = new LwProperty ( PROP_ProfileByProjectingLinEnt3dRule_IsRange, boolLwt, PropertyIndex.IsRange ) ;
        m_class.Add ( lwp ) ;
        }
      return ( m_class );
      }
    }

  /// <summary>
  /// Returns the rule's IsRange entry for tag 1; for any other tag it returns a new BoolEntry
  /// holding false.
  /// </summary>
  private static void GetBoolDelegate(out BoolEntry entry, Object instanceData, Object propertyData, Int32 arrayIndex
                    , IECPropertyValue propValue)
    {
    ProfileByProjectingLinEnt3dRule profileData = instanceData as ProfileByProjectingLinEnt3dRule;

    switch ((PropertyIndex)((int)propertyData))
      {
      case PropertyIndex.IsRange:           { entry = profileData.IsRange;  return; }
      default:
        break;
      }

    entry = new BoolEntry(false);
    }

  private static void SetBoolDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue
                  , BoolEntry value)
    {
    ProfileByProjectingLinEnt3dRule profileData = instanceData as ProfileByProjectingLinEnt3dRule;

    switch ((PropertyIndex)((int)propertyData))
      {
      // Copies value.Value into the rule's existing IsRange entry instead of assigning the
      // incoming entry itself.
      case PropertyIndex.IsRange:         { profileData.IsRange.Value = value.Value;  return; }
      // Any tag other than 1 is ignored and the rule is not changed.
      default:
        break;
      }
    }

  #endregion Class
  }  // static class ECProfileByProjectingLinEnt3dRuleBinder

} ;  // Namespace
